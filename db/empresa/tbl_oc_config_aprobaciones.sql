CREATE TABLE tbl_oc_config_aprobaciones (
  id_configuracion INT NOT NULL AUTO_INCREMENT,
  tipo_compra VARCHAR(20) NOT NULL DEFAULT 'TODOS',
  monto_minimo DECIMAL(18,2) NOT NULL DEFAULT 0,
  monto_maximo DECIMAL(18,2) NOT NULL DEFAULT 999999999.99,
  nivel_aprobacion INT NOT NULL DEFAULT 1,
  rol_aprobador VARCHAR(50) NULL,
  usuario_aprobador VARCHAR(50) NULL,
  activo TINYINT(1) NOT NULL DEFAULT 1,
  usuario_creacion VARCHAR(50) NULL,
  fecha_creacion DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  usuario_modificacion VARCHAR(50) NULL,
  fecha_modificacion DATETIME NULL,
  PRIMARY KEY (id_configuracion)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
