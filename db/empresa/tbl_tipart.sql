-- Item types (TipoArticulo): a two-character code and its name.
CREATE TABLE tbl_tipart (
  id VARCHAR(4) NOT NULL,
  Descripcion VARCHAR(60) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
