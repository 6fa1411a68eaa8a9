-- Debit note reasons (SUNAT catalogue 10).
CREATE TABLE tbl_tipond (
  id VARCHAR(2) NOT NULL,
  Descripcion VARCHAR(100) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
