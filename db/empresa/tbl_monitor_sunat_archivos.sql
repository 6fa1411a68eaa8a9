-- Files of a document of the SUNAT monitor (tbl_monitor_sunat_pe.id = monitor_id): XML, signed XML, CDR,
-- PDF, kept base64 with their size and SHA-256 until fecha_expiracion; the mail form attaches them.
CREATE TABLE tbl_monitor_sunat_archivos (
  id INT NOT NULL AUTO_INCREMENT,
  monitor_id INT NOT NULL,
  tipo_archivo VARCHAR(20) NOT NULL,
  contenido_b64 LONGTEXT NULL,
  bytes_originales INT NULL,
  hash_sha256 VARCHAR(64) NULL,
  fecha_expiracion DATETIME NULL,
  PRIMARY KEY (id),
  KEY ix_monitor (monitor_id),
  KEY ix_expira (fecha_expiracion)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
