CREATE TABLE tbl_oc_historial_documentos (
  id_documento INT NOT NULL AUTO_INCREMENT,
  id_oc INT NOT NULL,
  tipo_documento VARCHAR(50) NULL,
  numero_documento VARCHAR(60) NULL,
  fecha_documento DATE NULL,
  fecha_recepcion DATE NULL,
  archivo_ruta VARCHAR(500) NULL,
  nombre_archivo VARCHAR(255) NULL,
  tamano_archivo BIGINT NULL,
  observaciones TEXT NULL,
  estado_documento VARCHAR(20) NULL DEFAULT 'PENDIENTE',
  usuario_carga VARCHAR(50) NULL,
  fecha_carga DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  usuario_revision VARCHAR(50) NULL,
  fecha_revision DATETIME NULL,
  PRIMARY KEY (id_documento),
  KEY ix_ochd_oc (id_oc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
