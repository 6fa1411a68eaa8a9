CREATE TABLE tbl_oc_aprobaciones (
  id_aprobacion INT NOT NULL AUTO_INCREMENT,
  id_oc INT NOT NULL,
  nivel_aprobacion INT NOT NULL,
  usuario_aprobador VARCHAR(50) NULL,
  estado_aprobacion VARCHAR(20) NOT NULL DEFAULT 'PENDIENTE',
  comentarios TEXT NULL,
  usuario_registro VARCHAR(50) NULL,
  fecha_asignacion DATETIME NULL,
  fecha_aprobacion DATETIME NULL,
  PRIMARY KEY (id_aprobacion),
  KEY ix_apr_oc (id_oc),
  KEY ix_apr_usuario (usuario_aprobador, estado_aprobacion)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
