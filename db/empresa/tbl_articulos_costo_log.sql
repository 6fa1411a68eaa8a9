-- History of an item's standard cost changes, with the purchase it came from when given
-- (package price, content and unit).
CREATE TABLE tbl_articulos_costo_log (
  id INT NOT NULL AUTO_INCREMENT,
  id_articulo VARCHAR(30) NOT NULL,
  fecha_cambio DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  usuario VARCHAR(60) NULL,
  costo_anterior DECIMAL(18,5) NOT NULL DEFAULT 0,
  costo_nuevo DECIMAL(18,5) NOT NULL DEFAULT 0,
  precio_envase DECIMAL(18,4) NULL,
  contenido_envase DECIMAL(18,4) NULL,
  unidad_envase VARCHAR(20) NULL,
  motivo VARCHAR(255) NULL,
  PRIMARY KEY (id),
  KEY ix_costo_log_articulo (id_articulo, fecha_cambio)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
