-- The company of this database (one row). Column order matters: code reads columns 0-6 by position.
CREATE TABLE tbl_empresa (
  id VARCHAR(20) NOT NULL,
  Nombre VARCHAR(250) NULL,
  Direccion VARCHAR(300) NULL,
  Dir2 VARCHAR(300) NULL,
  NomComercial VARCHAR(250) NULL,
  Email VARCHAR(200) NULL,
  Telefonos VARCHAR(100) NULL,
  Electronica TINYINT NOT NULL DEFAULT 1,
  codpost VARCHAR(6) NULL,
  numdir VARCHAR(20) NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  Anticipos DECIMAL(14,2) NOT NULL DEFAULT 0,
  Restaurante TINYINT NOT NULL DEFAULT 0,
  Logo LONGBLOB NULL,
  tactil TINYINT NOT NULL DEFAULT 0,
  despachos TINYINT NOT NULL DEFAULT 0,
  scaner TINYINT NOT NULL DEFAULT 0,
  tempo TINYINT NOT NULL DEFAULT 0,
  ValidaPre TINYINT NOT NULL DEFAULT 0,
  cupon_secret VARCHAR(100) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
