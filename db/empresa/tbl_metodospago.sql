-- Extra settlement methods recorded on collections (frmCompensarCxC uses COMPENSACION).
CREATE TABLE tbl_metodospago (
  id INT NOT NULL,
  nombre VARCHAR(60) NOT NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
