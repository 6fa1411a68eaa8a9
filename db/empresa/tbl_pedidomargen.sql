-- Margin of each order line for managers: price without tax, cost, margin and factor (margin/price).
CREATE TABLE tbl_pedidomargen (
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  seq INT NOT NULL,
  precio DECIMAL(14,4) NOT NULL DEFAULT 0,
  costo DECIMAL(14,4) NOT NULL DEFAULT 0,
  Margen DECIMAL(14,2) NOT NULL DEFAULT 0,
  Factor DECIMAL(10,4) NOT NULL DEFAULT 0,
  PRIMARY KEY (id_terminal, id_venta, seq)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
