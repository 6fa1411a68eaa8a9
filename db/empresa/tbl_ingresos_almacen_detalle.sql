-- Lines of a warehouse entry; what enters stock is cantidad - merma_recepcion.
CREATE TABLE tbl_ingresos_almacen_detalle (
  id_ingreso INT NOT NULL,
  sec INT NOT NULL,
  id_articulo VARCHAR(30) NOT NULL,
  cantidad DECIMAL(18,4) NOT NULL DEFAULT 0,
  costo_unit DECIMAL(18,6) NOT NULL DEFAULT 0,
  costo_total DECIMAL(18,4) NOT NULL DEFAULT 0,
  merma_recepcion DECIMAL(18,4) NOT NULL DEFAULT 0,
  PRIMARY KEY (id_ingreso, sec)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
