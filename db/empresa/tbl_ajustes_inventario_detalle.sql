-- Lines of an inventory adjustment.
CREATE TABLE tbl_ajustes_inventario_detalle (
  id_ajuste INT NOT NULL,
  sec INT NOT NULL,
  id_articulo VARCHAR(30) NOT NULL,
  cantidad DECIMAL(18,4) NOT NULL DEFAULT 0,
  costo_unit DECIMAL(18,6) NOT NULL DEFAULT 0,
  valor DECIMAL(18,4) NOT NULL DEFAULT 0,
  PRIMARY KEY (id_ajuste, sec)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
