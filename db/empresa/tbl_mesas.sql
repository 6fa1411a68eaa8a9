-- Tables of a room (id_area, a tbl_areas row of tipo 1). Estado: tbl_mesasestado (0 free,
-- 1 occupied, 2 reserved); 99 = removed. Column order matters: Mesa.Cargar reads "select *" by
-- position (id, Descripcion, Numero, id_area, Estado).
CREATE TABLE tbl_mesas (
  id INT NOT NULL AUTO_INCREMENT,
  Descripcion VARCHAR(60) NOT NULL,
  Numero VARCHAR(10) NULL,
  id_area INT NULL,
  Estado INT NOT NULL DEFAULT 0,
  PRIMARY KEY (id),
  KEY ix_mesas_area (id_area)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
