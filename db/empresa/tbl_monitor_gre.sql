-- Dispatch guides sent by the earlier SOAP channel, with SUNAT's answer code (0 accepted) and the
-- query link of an accepted guide (urlquery, the guide PDF's QR).
CREATE TABLE tbl_monitor_gre (
  Serie INT NOT NULL,
  Correlativo INT NOT NULL,
  code VARCHAR(10) NULL,
  mensaje VARCHAR(500) NULL,
  urlquery VARCHAR(500) NULL,
  FechaHora DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (Serie, Correlativo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
