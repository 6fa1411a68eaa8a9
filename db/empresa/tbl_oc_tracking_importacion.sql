CREATE TABLE tbl_oc_tracking_importacion (
  id_tracking INT NOT NULL AUTO_INCREMENT,
  id_oc INT NOT NULL,
  evento VARCHAR(100) NOT NULL,
  fecha_evento DATETIME NULL,
  fecha_estimada DATETIME NULL,
  fecha_real DATETIME NULL,
  ubicacion VARCHAR(150) NULL,
  observaciones TEXT NULL,
  documento_referencia VARCHAR(100) NULL,
  estado_evento VARCHAR(20) NULL DEFAULT 'PENDIENTE',
  usuario_registro VARCHAR(50) NULL,
  fecha_registro DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (id_tracking),
  KEY ix_track_oc (id_oc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
