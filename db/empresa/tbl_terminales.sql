-- Series (points of sale) per document type, with their branch data and last number used.
-- Terminal.Cargar reads the columns by position: 0 id, 1 tipdoc, 2 Correlativo, 3 Descripcion,
-- 4 Direccion, 5 Contacto, 6 id_almacen, 7 Telefonos, 8 ListPrecios, 9 Estado.
CREATE TABLE tbl_terminales (
  id INT NOT NULL,
  tipdoc VARCHAR(2) NOT NULL,
  Correlativo INT NOT NULL DEFAULT 0,
  Descripcion VARCHAR(150) NULL,
  Direccion VARCHAR(300) NULL,
  Contacto VARCHAR(150) NULL,
  id_almacen INT NULL,
  Telefonos VARCHAR(100) NULL,
  ListPrecios INT NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id, tipdoc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
