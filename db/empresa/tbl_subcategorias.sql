-- Item subcategories (Categorias/Subcategorias): the next id is MAX(id)+1, given by the insert itself.
CREATE TABLE tbl_subcategorias (
  id INT NOT NULL,
  Descripcion VARCHAR(60) NULL,
  Comentarios VARCHAR(250) NULL,
  Imagen LONGBLOB NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
