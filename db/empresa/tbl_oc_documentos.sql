CREATE TABLE tbl_oc_documentos (
  id INT NOT NULL AUTO_INCREMENT,
  id_oc INT NOT NULL,
  nombre_documento VARCHAR(255) NULL,
  tipo_documento VARCHAR(50) NULL,
  fecha_subida DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  `tamaño` BIGINT NULL,
  ruta_archivo VARCHAR(500) NULL,
  PRIMARY KEY (id),
  KEY ix_ocdoc_oc (id_oc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
