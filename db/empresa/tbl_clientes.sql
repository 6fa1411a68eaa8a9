-- Customers; ruc is the identity document number, id_tipdoc its type (SUNAT catalogue 06).
-- Column order matters: Cliente.Cargar reads "select *" by position (0 id_tipdoc, 2 Nombre ...
-- 22 email2). id_cliente is the row number ClienteAdd updates by; Estado 99 marks a RUC that
-- failed the SUNAT lookup.
CREATE TABLE tbl_clientes (
  id_tipdoc VARCHAR(2) NOT NULL DEFAULT '6',
  id_cliente INT NOT NULL AUTO_INCREMENT,
  Nombre VARCHAR(250) NULL,
  Comercial VARCHAR(250) NULL,
  Direccion VARCHAR(300) NULL,
  ruc VARCHAR(20) NOT NULL,
  Ean VARCHAR(20) NULL,
  Contacto VARCHAR(150) NULL,
  Telefonos VARCHAR(100) NOT NULL DEFAULT '',
  id_condpago INT NULL DEFAULT 1,
  id_listaprecios INT NOT NULL DEFAULT 1,
  id_listapreciop INT NOT NULL DEFAULT 1,
  Cliente TINYINT NOT NULL DEFAULT 1,
  Proveedor TINYINT NOT NULL DEFAULT 0,
  id_ubigeo VARCHAR(6) NULL,
  Estado INT NOT NULL DEFAULT 1,
  email VARCHAR(200) NULL,
  liquidar TINYINT NOT NULL DEFAULT 0,
  distribuidor TINYINT NOT NULL DEFAULT 0,
  contacto1 VARCHAR(150) NULL,
  email1 VARCHAR(200) NULL,
  contacto2 VARCHAR(150) NULL,
  email2 VARCHAR(200) NULL,
  telefono_norm VARCHAR(20) NULL,
  PRIMARY KEY (ruc),
  KEY ix_clientes_telefono_norm (telefono_norm),
  UNIQUE KEY ux_id_cliente (id_cliente)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
