CREATE TABLE tbl_oc_documento_archivos (
  id INT NOT NULL AUTO_INCREMENT,
  id_documento INT NOT NULL,
  nombre_archivo VARCHAR(255) NULL,
  extension VARCHAR(20) NULL,
  mime_type VARCHAR(100) NULL,
  contenido_b64 LONGTEXT NULL,
  bytes_originales BIGINT NULL,
  hash_sha256 VARCHAR(64) NULL,
  fecha_creacion DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (id),
  UNIQUE KEY uk_ocda_documento (id_documento)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
