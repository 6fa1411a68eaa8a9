-- Who asked for a controlled action, who authorized it with a PIN and whether it was granted
-- (AutorizacionService.Anotar; read by frmBitacoraAutorizaciones).
CREATE TABLE tbl_autorizaciones_log (
  id INT NOT NULL AUTO_INCREMENT,
  FechaHora DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  Tipo VARCHAR(30) NOT NULL,
  Usuario VARCHAR(60) NULL,
  Supervisor VARCHAR(60) NULL,
  Documento VARCHAR(40) NULL,
  Detalle VARCHAR(255) NULL,
  Concedida TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (id),
  KEY ix_fecha (FechaHora)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
