-- Advance payments applied to a sales document.
CREATE TABLE tbl_antiaplicados (
  corr VARCHAR(30) NOT NULL,
  TD VARCHAR(2) NOT NULL,
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  Monto DECIMAL(14,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (corr, TD, id_terminal, id_venta)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
