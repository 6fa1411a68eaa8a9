-- Modifier groups (e.g. "Término de la carne"): seleccion UNA or VARIAS options, obligatorio
-- when the order line needs one.
CREATE TABLE tbl_modificador_grupos (
  id INT NOT NULL AUTO_INCREMENT,
  nombre VARCHAR(60) NOT NULL,
  seleccion VARCHAR(10) NOT NULL DEFAULT 'VARIAS',
  obligatorio TINYINT NOT NULL DEFAULT 0,
  orden INT NULL,
  activo TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
