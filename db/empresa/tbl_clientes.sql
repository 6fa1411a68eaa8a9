-- Customers; ruc is the identity document number, id_tipdoc its type (SUNAT catalogue 06).
CREATE TABLE tbl_clientes (
  ruc VARCHAR(20) NOT NULL,
  id_tipdoc VARCHAR(2) NOT NULL DEFAULT '6',
  Nombre VARCHAR(250) NULL,
  Comercial VARCHAR(250) NULL,
  Direccion VARCHAR(300) NULL,
  id_ubigeo VARCHAR(6) NULL,
  email VARCHAR(200) NULL,
  id_condpago INT NULL,
  PRIMARY KEY (ruc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
