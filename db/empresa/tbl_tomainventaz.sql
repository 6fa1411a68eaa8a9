-- Storage zones of a warehouse (counts and item locations).
CREATE TABLE tbl_tomainventaz (
  id_Zona INT NOT NULL AUTO_INCREMENT,
  Zona VARCHAR(60) NOT NULL,
  Descripcion VARCHAR(150) NULL,
  id_almacen INT NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id_Zona)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
