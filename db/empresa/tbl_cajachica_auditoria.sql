-- Audit trail of petty-cash boxes: who created, changed, closed or voided each box.
CREATE TABLE tbl_cajachica_auditoria (
  id INT NOT NULL AUTO_INCREMENT,
  id_caja INT NOT NULL,
  usuario VARCHAR(100) NULL,
  accion VARCHAR(40) NOT NULL,
  detalle TEXT NULL,
  fecha DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (id),
  KEY ix_cajachica_auditoria_caja (id_caja)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
