-- Dispatch guides sent to SUNAT's GRE API: the ticket received and the answer to its query
-- (Code 0 accepted, 98 in process, 95/96/97 need review, NULL not yet queried); Cdr is the
-- returned CDR zip in base64.
CREATE TABLE tbl_monitor_sunat_gre (
  RucEmisor VARCHAR(11) NULL,
  Serie INT NOT NULL,
  Correlativo INT NOT NULL,
  DocSunat VARCHAR(60) NULL,
  Ticket VARCHAR(60) NULL,
  FechaTicket DATETIME NULL,
  Code VARCHAR(10) NULL,
  mensaje VARCHAR(500) NULL,
  observaciones TEXT NULL,
  urlQuery VARCHAR(500) NULL,
  Cdr LONGTEXT NULL,
  PRIMARY KEY (Serie, Correlativo),
  KEY ix_ticket (Ticket)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
