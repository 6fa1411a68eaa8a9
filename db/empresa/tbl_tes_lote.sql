-- Treasury: one row per imported bank file (batch), with its date range and row counts.
CREATE TABLE tbl_tes_lote (
  id INT NOT NULL AUTO_INCREMENT,
  id_cuenta INT NOT NULL,
  id_banco VARCHAR(10) NULL,
  formato VARCHAR(20) NULL,
  archivo VARCHAR(255) NULL,
  rango_desde DATE NULL,
  rango_hasta DATE NULL,
  usuario VARCHAR(100) NULL,
  filas_total INT NOT NULL DEFAULT 0,
  filas_nuevas INT NOT NULL DEFAULT 0,
  filas_dup INT NOT NULL DEFAULT 0,
  fecha DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
