-- Modifier groups offered with an item.
CREATE TABLE tbl_articulo_modificadores (
  id_articulo VARCHAR(30) NOT NULL,
  id_grupo INT NOT NULL,
  PRIMARY KEY (id_articulo, id_grupo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
