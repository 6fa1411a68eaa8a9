-- Items.
CREATE TABLE tbl_articulos (
  id VARCHAR(30) NOT NULL,
  Descripcion VARCHAR(250) NULL,
  Umedida VARCHAR(10) NULL,
  costo_estandar DECIMAL(18,6) NULL,
  id_tax INT NULL,
  estado TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
