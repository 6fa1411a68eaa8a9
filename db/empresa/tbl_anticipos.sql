-- Advance payments received (td/Documento of the document issued for them).
CREATE TABLE tbl_anticipos (
  corr VARCHAR(30) NOT NULL,
  td VARCHAR(2) NULL,
  Documento VARCHAR(20) NULL,
  Monto DECIMAL(14,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (corr)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
