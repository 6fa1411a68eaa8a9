-- Who authorized what: each supervisor PIN check (granted or refused) with the document it
-- touched (AutorizacionService.Anotar, the API's item void).
CREATE TABLE tbl_autorizaciones_log (
  id INT NOT NULL AUTO_INCREMENT,
  FechaHora DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  Tipo VARCHAR(30) NULL,
  Usuario VARCHAR(60) NULL,
  Supervisor VARCHAR(60) NULL,
  Documento VARCHAR(40) NULL,
  Detalle VARCHAR(255) NULL,
  Concedida TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (id),
  KEY ix_autorizaciones_log_fecha (FechaHora)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
