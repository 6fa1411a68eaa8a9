-- Which preparation stations (tbl_areas tipo 2) make an item; parte is the part of the dish the
-- station prepares (blank = the whole dish).
CREATE TABLE tbl_articulo_areas_atencion (
  id_articulo VARCHAR(30) NOT NULL,
  id_area INT NOT NULL,
  parte VARCHAR(120) NULL,
  PRIMARY KEY (id_articulo, id_area)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
