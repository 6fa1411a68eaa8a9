-- Banks (SUNAT-style two-digit codes).
CREATE TABLE tbl_bancos (
  id VARCHAR(10) NOT NULL,
  Nombre VARCHAR(100) NOT NULL,
  descripcion VARCHAR(100) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
