-- Daily counters of the SUNAT summaries (Dato RC = daily summary, RA = voiding).
CREATE TABLE tbl_corresunat (
  Dato VARCHAR(5) NOT NULL,
  Fecha DATE NOT NULL,
  Cuenta INT NOT NULL DEFAULT 0,
  PRIMARY KEY (Dato, Fecha)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
