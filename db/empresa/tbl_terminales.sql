-- Series (points of sale) per document type, with their branch data and last number used.
CREATE TABLE tbl_terminales (
  id INT NOT NULL,
  tipdoc VARCHAR(2) NOT NULL,
  Descripcion VARCHAR(150) NULL,
  Direccion VARCHAR(300) NULL,
  Telefonos VARCHAR(100) NULL,
  Correlativo INT NOT NULL DEFAULT 0,
  ListPrecios INT NULL,
  id_almacen INT NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id, tipdoc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
