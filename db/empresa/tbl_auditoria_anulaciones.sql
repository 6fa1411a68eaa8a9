-- Log of cancelled orders and sales documents (AuditoriaAnulaciones): the state before the cancel,
-- the open till it falls in (id_caja) and how it had been paid.
CREATE TABLE tbl_auditoria_anulaciones (
  id_aud BIGINT NOT NULL AUTO_INCREMENT,
  fecha_anulacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  usuario_logueado VARCHAR(60) NULL,
  terminal_pc VARCHAR(100) NULL,
  id_caja INT NULL,
  tipo_doc VARCHAR(5) NULL,
  id_terminal_pos VARCHAR(20) NULL,
  id_venta VARCHAR(20) NULL,
  id_cliente VARCHAR(20) NULL,
  nombre_cliente VARCHAR(250) NULL,
  monto_total DECIMAL(14,2) NULL,
  cond_pago_id INT NULL,
  cond_pago_desc VARCHAR(100) NULL,
  pago_efectivo TINYINT NOT NULL DEFAULT 0,
  metodos_pago VARCHAR(500) NULL,
  estado_previo VARCHAR(60) NULL,
  motivo VARCHAR(250) NULL,
  PRIMARY KEY (id_aud),
  KEY ix_fecha (fecha_anulacion),
  KEY ix_caja (id_caja)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
