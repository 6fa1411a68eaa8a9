-- Real unit cost of an item per period (Ejercicio, Periodo) as of ultimodia, written when recipe
-- costs are recalculated from the inventory (sp_recalcular_costo_real).
CREATE TABLE tbl_costomovil (
  id_articulo VARCHAR(30) NOT NULL,
  Ejercicio INT NOT NULL,
  Periodo INT NOT NULL,
  ultimodia DATE NOT NULL,
  costo DECIMAL(18,6) NOT NULL DEFAULT 0,
  PRIMARY KEY (id_articulo, Ejercicio, Periodo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
