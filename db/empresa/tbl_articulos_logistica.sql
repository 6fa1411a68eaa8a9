-- Storage zone of an item in a warehouse (Articulo, "Logística" tab).
CREATE TABLE tbl_articulos_logistica (
  id_material VARCHAR(30) NOT NULL,
  id_almacen INT NOT NULL,
  id_zona INT NOT NULL,
  PRIMARY KEY (id_material, id_almacen)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
