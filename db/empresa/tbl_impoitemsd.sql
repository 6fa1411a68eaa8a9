-- Items of an import costing sheet: FOB unit price in foreign currency, its share (Factor) of the
-- expenses (Reparto, in soles), the landed total (COSTO_N) and unit cost (Costo) in soles.
CREATE TABLE tbl_impoitemsd (
  id INT NOT NULL,
  Sec INT NOT NULL,
  id_articulo VARCHAR(30) NOT NULL,
  Cantidad DECIMAL(18,4) NOT NULL DEFAULT 0,
  FOB_ME DECIMAL(24,10) NOT NULL DEFAULT 0,
  TOT_ME DECIMAL(24,10) NOT NULL DEFAULT 0,
  Factor DECIMAL(24,10) NOT NULL DEFAULT 0,
  Reparto DECIMAL(24,10) NOT NULL DEFAULT 0,
  COSTO_N DECIMAL(24,10) NOT NULL DEFAULT 0,
  Costo DECIMAL(24,10) NOT NULL DEFAULT 0,
  PRIMARY KEY (id, Sec)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
