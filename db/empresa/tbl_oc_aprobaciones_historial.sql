CREATE TABLE tbl_oc_aprobaciones_historial (
  id_historial INT NOT NULL AUTO_INCREMENT,
  id_aprobacion INT NULL,
  id_oc INT NOT NULL,
  nivel_aprobacion INT NULL,
  usuario_aprobador VARCHAR(50) NULL,
  estado_anterior VARCHAR(30) NULL,
  estado_nuevo VARCHAR(30) NULL,
  comentarios TEXT NULL,
  usuario_accion VARCHAR(50) NULL,
  fecha_accion DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  ip_usuario VARCHAR(60) NULL,
  detalles_adicionales TEXT NULL,
  PRIMARY KEY (id_historial),
  KEY ix_aprh_oc (id_oc),
  KEY ix_aprh_apr (id_aprobacion)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
