-- Models of a brand (Modelo/Modelos).
CREATE TABLE tbl_modelos (
  id INT NOT NULL AUTO_INCREMENT,
  id_marca INT NULL,
  Descripcion VARCHAR(60) NULL,
  Comentarios VARCHAR(250) NULL,
  Imagen LONGBLOB NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
