-- Print queue: tickets (COMANDA, PRECUENTA, PEDIDO) put by sp_print_encolar, claimed by the print server
-- (ColaImpresionWorker, sp_print_reclamar) and closed by sp_print_completar.
-- estado: 0 pending, 1 printing (claimed), 2 printed, 3 error (out of attempts).
CREATE TABLE tbl_print_jobs (
  id INT NOT NULL AUTO_INCREMENT,
  origen VARCHAR(20) NULL,
  tipo VARCHAR(20) NOT NULL,
  id_terminal INT NOT NULL DEFAULT 0,
  id_venta INT NOT NULL DEFAULT 0,
  id_area INT NULL,
  impresora VARCHAR(200) NULL,
  copias INT NOT NULL DEFAULT 1,
  contenido MEDIUMTEXT NULL,
  referencia VARCHAR(250) NULL,
  clave_idem VARCHAR(120) NULL,
  id_comanda INT NULL,
  estado TINYINT NOT NULL DEFAULT 0,
  intentos INT NOT NULL DEFAULT 0,
  ultimo_error VARCHAR(1000) NULL,
  claim_maquina VARCHAR(80) NULL,
  claim_fecha DATETIME NULL,
  creado DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  impreso DATETIME NULL,
  PRIMARY KEY (id),
  UNIQUE KEY ux_clave_idem (clave_idem),
  KEY ix_estado (estado, id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
