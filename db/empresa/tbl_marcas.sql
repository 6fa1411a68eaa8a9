-- Brands (Marca/Marcas); Marca is the name under the column name Promocion reads.
CREATE TABLE tbl_marcas (
  id INT NOT NULL AUTO_INCREMENT,
  Descripcion VARCHAR(60) NULL,
  Comentarios VARCHAR(250) NULL,
  Imagen LONGBLOB NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  Marca VARCHAR(60) AS (Descripcion) VIRTUAL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
