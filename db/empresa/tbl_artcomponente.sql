-- Components of an item (ArticuloComp): id_padre is made of Cantidad of id_articulo.
CREATE TABLE tbl_artcomponente (
  id_padre VARCHAR(30) NOT NULL,
  id_articulo VARCHAR(30) NOT NULL,
  Cantidad DECIMAL(18,4) NOT NULL DEFAULT 0,
  PRIMARY KEY (id_padre, id_articulo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
