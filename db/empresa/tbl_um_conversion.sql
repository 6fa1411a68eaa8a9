-- Packing units an item can be received in (Articulo: "base").
CREATE TABLE tbl_um_conversion (
  id VARCHAR(10) NOT NULL,
  nombre VARCHAR(60) NULL,
  Descripcion VARCHAR(100) NULL,
  activo TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
