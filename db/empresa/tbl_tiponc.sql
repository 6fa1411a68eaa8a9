-- Credit note reasons (SUNAT catalogue 09).
CREATE TABLE tbl_tiponc (
  id VARCHAR(2) NOT NULL,
  Descripcion VARCHAR(100) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
