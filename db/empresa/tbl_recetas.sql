-- Recipes: the finished item (id_articulo_prod) made from the inputs of tbl_recetas_detalle;
-- rendimiento is what one batch yields (in unidad_medida). Cost totals per batch and per unit,
-- at standard and at real input cost, follow the lines (Receta, sp_propagar_costo_a_recetas).
CREATE TABLE tbl_recetas (
  id INT NOT NULL AUTO_INCREMENT,
  id_articulo_prod VARCHAR(30) NOT NULL,
  descripcion VARCHAR(250) NULL,
  rendimiento DECIMAL(18,5) NOT NULL DEFAULT 1,
  unidad_medida VARCHAR(10) NULL,
  porciones DECIMAL(14,3) NULL,
  unidad_porcion VARCHAR(30) NULL,
  estado TINYINT NOT NULL DEFAULT 1,
  costo_std_total DECIMAL(18,5) NOT NULL DEFAULT 0,
  costo_std_unit DECIMAL(18,6) NOT NULL DEFAULT 0,
  costo_real_total DECIMAL(18,5) NOT NULL DEFAULT 0,
  costo_real_unit DECIMAL(18,6) NOT NULL DEFAULT 0,
  usuario_creacion VARCHAR(60) NULL,
  fecha_creacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  fecha_actualizacion DATETIME NULL,
  PRIMARY KEY (id),
  KEY ix_recetas_prod (id_articulo_prod)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
