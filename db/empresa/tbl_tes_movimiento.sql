-- Treasury: bank account movements (tbl_tes_cuenta.id); hash_dedup keeps a re-imported file from
-- adding the same movement twice.
CREATE TABLE tbl_tes_movimiento (
  id INT NOT NULL AUTO_INCREMENT,
  id_cuenta INT NOT NULL,
  fecha DATE NOT NULL,
  fecha_valuta DATE NULL,
  descripcion VARCHAR(500) NULL,
  monto DECIMAL(16,2) NOT NULL DEFAULT 0,
  agencia VARCHAR(100) NULL,
  nro_operacion VARCHAR(40) NULL,
  usuario_banco VARCHAR(60) NULL,
  saldo DECIMAL(16,2) NULL,
  id_lote INT NULL,
  hash_dedup CHAR(40) NOT NULL,
  conciliado TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (id),
  UNIQUE KEY uq_tes_movimiento_hash (hash_dedup),
  KEY ix_tes_movimiento_cuenta (id_cuenta, fecha)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
