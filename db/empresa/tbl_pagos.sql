-- Payments of an issued sales document (one row per method; cash consolidated in one row).
-- Column order matters: the code inserts by position.
CREATE TABLE tbl_pagos (
  id_terminal INT NOT NULL,
  Id_venta INT NOT NULL,
  Secuencia INT NOT NULL,
  Monto DECIMAL(20,5) NOT NULL DEFAULT 0,
  id_tpago INT NOT NULL DEFAULT 0,
  Pago DECIMAL(20,5) NOT NULL DEFAULT 0,
  Dinero DECIMAL(20,5) NOT NULL DEFAULT 0,
  Cambio DECIMAL(20,5) NOT NULL DEFAULT 0,
  Referencia TEXT NULL,
  id_moneda INT NOT NULL DEFAULT 0,
  ME DECIMAL(20,5) NOT NULL DEFAULT 0,
  TC DECIMAL(20,5) NOT NULL DEFAULT 0,
  TipDoc CHAR(2) NOT NULL DEFAULT 'TK',
  PRIMARY KEY (id_terminal, Secuencia, Id_venta, TipDoc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
