-- One row per document sent to SUNAT (tip/serie/documento): file sent, CDR code and text, ticket of a summary.
CREATE TABLE tbl_logsunverificador (
  origen VARCHAR(5) NULL,
  tip VARCHAR(2) NOT NULL,
  serie INT NOT NULL,
  documento INT NOT NULL,
  doc_envio VARCHAR(60) NULL,
  codigo VARCHAR(10) NULL,
  envio VARCHAR(500) NULL,
  observaciones VARCHAR(1000) NULL,
  ticket VARCHAR(40) NULL,
  PRIMARY KEY (tip, serie, documento)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
