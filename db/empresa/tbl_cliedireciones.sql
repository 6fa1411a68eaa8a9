-- Addresses of a customer: id_direccion 0 is the fiscal address, the others its branches (SUNAT
-- establishment codes). The delivery zone follows the ubigeo (tbl_ubigeo_zona).
CREATE TABLE tbl_cliedireciones (
  id_cliente VARCHAR(20) NOT NULL,
  id_direccion INT NOT NULL,
  Tipo VARCHAR(100) NULL,
  Direccion VARCHAR(300) NULL,
  id_ubigeo VARCHAR(6) NULL,
  PRIMARY KEY (id_cliente, id_direccion)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
