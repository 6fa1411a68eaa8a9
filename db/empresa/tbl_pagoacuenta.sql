-- Payments on account (advances) of an order, each with the receipt document it was issued on.
CREATE TABLE tbl_pagoacuenta (
  id_terminal INT NOT NULL,
  Pedido INT NOT NULL,
  Tipdoc CHAR(2) NOT NULL DEFAULT '',
  id_Venta INT NOT NULL DEFAULT 0,
  Monto DECIMAL(20,5) NOT NULL DEFAULT 0,
  PRIMARY KEY (id_terminal, Pedido, Tipdoc, id_Venta)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
