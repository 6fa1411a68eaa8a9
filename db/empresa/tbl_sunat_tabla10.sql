-- SUNAT catalogue 10 (document types).
CREATE TABLE tbl_sunat_tabla10 (
  codigo VARCHAR(2) NOT NULL,
  descripcion_corta VARCHAR(60) NOT NULL,
  descripcion VARCHAR(250) NULL,
  vigente TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (codigo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
