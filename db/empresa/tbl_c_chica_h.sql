-- Expense cash boxes (older model): header; estado 'C' = closed. saldo in cents, kept by CajaHhelper.
CREATE TABLE tbl_c_chica_h (
  id INT NOT NULL AUTO_INCREMENT,
  serie INT NOT NULL DEFAULT 0,
  fecha DATETIME NOT NULL,
  usuario VARCHAR(50) NULL,
  estado CHAR(1) NOT NULL DEFAULT 'A',
  saldo DECIMAL(14,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
