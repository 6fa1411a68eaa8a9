-- Salespeople (id is a code, not a number).
CREATE TABLE tbl_vendedores (
  id VARCHAR(20) NOT NULL,
  Nombres VARCHAR(150) NULL,
  Email VARCHAR(200) NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
