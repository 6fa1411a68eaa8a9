-- Local users of the company (id = tbl_accesos.id_usuario_local in sociedades); pin is the hashed PIN.
CREATE TABLE tbl_usuarios (
  id VARCHAR(50) NOT NULL,
  Nombres VARCHAR(150) NULL,
  Direccion VARCHAR(250) NULL,
  Rol VARCHAR(50) NULL,
  Imagen LONGBLOB NULL,
  Pos TINYINT NOT NULL DEFAULT 1,
  Sistema TINYINT NOT NULL DEFAULT 0,
  Vendedor TINYINT NOT NULL DEFAULT 0,
  Estado TINYINT NOT NULL DEFAULT 1,
  pin VARCHAR(64) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
