-- Free-text event log of the program.
CREATE TABLE tbl_eventos (
  id INT NOT NULL AUTO_INCREMENT,
  Evento TEXT NULL,
  FechaHora DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
