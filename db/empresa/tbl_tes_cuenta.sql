-- Company bank accounts (treasury): bank, currency and number are the unique key; balances as last imported.
CREATE TABLE tbl_tes_cuenta (
  id INT NOT NULL AUTO_INCREMENT,
  id_banco VARCHAR(10) NOT NULL,
  id_moneda INT NOT NULL DEFAULT 1,
  numero VARCHAR(40) NOT NULL,
  alias VARCHAR(100) NULL,
  titular VARCHAR(200) NULL,
  tipo VARCHAR(40) NULL,
  estado VARCHAR(40) NULL,
  saldo_liquido DECIMAL(16,2) NULL,
  saldo_no_disp DECIMAL(16,2) NULL,
  saldo_contable DECIMAL(16,2) NULL,
  fecha_saldo DATETIME NULL,
  activo TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id),
  UNIQUE KEY uq_tes_cuenta (id_banco, numero, id_moneda)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
