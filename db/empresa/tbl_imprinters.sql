-- Printer per document type, series and workstation.
CREATE TABLE tbl_imprinters (
  td VARCHAR(2) NOT NULL,
  serie INT NOT NULL,
  terminal VARCHAR(100) NOT NULL,
  Impresora VARCHAR(200) NULL,
  Tipo INT NOT NULL DEFAULT 3,
  Papel INT NOT NULL DEFAULT 1,
  Driver INT NOT NULL DEFAULT 0,
  Preview INT NOT NULL DEFAULT 0,
  PRIMARY KEY (td, serie, terminal)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
