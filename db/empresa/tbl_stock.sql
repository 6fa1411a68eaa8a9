-- Stock per warehouse and item, with its average cost (c_Promedio) and value (c_total).
CREATE TABLE tbl_stock (
  id_almacen INT NOT NULL,
  id_articulo VARCHAR(30) NOT NULL,
  Stock_Dispo DECIMAL(18,4) NOT NULL DEFAULT 0,
  stock_comp DECIMAL(18,4) NOT NULL DEFAULT 0,
  c_Promedio DECIMAL(18,6) NOT NULL DEFAULT 0,
  c_total DECIMAL(18,4) NOT NULL DEFAULT 0,
  PRIMARY KEY (id_almacen, id_articulo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
