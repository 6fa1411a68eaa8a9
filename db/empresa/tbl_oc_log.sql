CREATE TABLE tbl_oc_log (
  id_log INT NOT NULL AUTO_INCREMENT,
  id_oc INT NOT NULL,
  numero_oc VARCHAR(30) NULL,
  tipo_evento VARCHAR(40) NOT NULL,
  campo_modificado VARCHAR(100) NULL,
  valor_anterior TEXT NULL,
  valor_nuevo TEXT NULL,
  descripcion TEXT NULL,
  usuario VARCHAR(50) NULL,
  ip_usuario VARCHAR(60) NULL,
  estacion_trabajo VARCHAR(100) NULL,
  detalles_adicionales TEXT NULL,
  fecha_evento DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (id_log),
  KEY ix_oclog_oc (id_oc, fecha_evento)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
