-- Inputs of a recipe per batch: quantity, planned waste (merma_pct) and the input's standard and
-- current real unit cost.
CREATE TABLE tbl_recetas_detalle (
  id_receta INT NOT NULL,
  sec INT NOT NULL,
  id_insumo VARCHAR(30) NOT NULL,
  cantidad DECIMAL(18,5) NOT NULL DEFAULT 0,
  merma_pct DECIMAL(8,2) NOT NULL DEFAULT 0,
  costo_std_snapshot DECIMAL(18,5) NOT NULL DEFAULT 0,
  costo_real_vigente DECIMAL(18,5) NOT NULL DEFAULT 0,
  PRIMARY KEY (id_receta, sec),
  KEY ix_recetas_detalle_insumo (id_insumo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
