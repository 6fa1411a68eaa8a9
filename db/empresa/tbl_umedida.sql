-- Units of measure and their SUNAT code (catalogue 03).
CREATE TABLE tbl_umedida (
  id INT NOT NULL AUTO_INCREMENT,
  Abreviatura VARCHAR(10) NOT NULL,
  Descripcion VARCHAR(60) NULL,
  sunat VARCHAR(5) NULL,
  PRIMARY KEY (id),
  UNIQUE KEY ux_abrev (Abreviatura)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
