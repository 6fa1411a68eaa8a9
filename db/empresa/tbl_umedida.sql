-- Units of measure: a two-character code (id), its name (Medida), the abbreviation printed on
-- documents, its SUNAT code (catalogue 03) and whether an item in it needs volume or weight.
CREATE TABLE tbl_umedida (
  id VARCHAR(2) NOT NULL,
  Medida VARCHAR(50) NULL,
  Abreviatura VARCHAR(10) NOT NULL,
  Descripcion VARCHAR(60) NULL,
  sunat VARCHAR(5) NULL,
  ObligarVolumen TINYINT NOT NULL DEFAULT 0,
  ObligarPeso TINYINT NOT NULL DEFAULT 0,
  Estado TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id),
  UNIQUE KEY ux_abrev (Abreviatura)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
