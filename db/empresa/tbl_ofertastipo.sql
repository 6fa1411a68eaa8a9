-- Kinds of offer; Promocion lays its form out by this id (0 to 10).
CREATE TABLE tbl_ofertastipo (
  ID INT NOT NULL,
  DESCRIPCION VARCHAR(100) NOT NULL,
  PRIMARY KEY (ID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
