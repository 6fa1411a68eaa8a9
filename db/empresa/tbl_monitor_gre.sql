-- Dispatch guides sent by the earlier SOAP channel, with SUNAT's answer code (0 accepted).
CREATE TABLE tbl_monitor_gre (
  Serie INT NOT NULL,
  Correlativo INT NOT NULL,
  code VARCHAR(10) NULL,
  mensaje VARCHAR(500) NULL,
  FechaHora DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (Serie, Correlativo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
