-- Quantities counted in a physical count session, one row per item (entered by the counting
-- device; read through vw_tomainventario).
CREATE TABLE tbl_tomainventad (
  id_inventario INT NOT NULL,
  id_articulo VARCHAR(30) NOT NULL,
  Cantidad DECIMAL(18,4) NOT NULL DEFAULT 0,
  Usuario VARCHAR(50) NULL,
  FechaHora DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (id_inventario, id_articulo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
