-- Digest and signature value of each signed electronic document.
CREATE TABLE tbl_ventafirmas (
  tipdoc VARCHAR(2) NOT NULL,
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  Hash VARCHAR(100) NULL,
  Firma TEXT NULL,
  PRIMARY KEY (tipdoc, id_terminal, id_venta)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
