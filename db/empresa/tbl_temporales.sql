-- Amounts paid on account of an order per method while it has no sales document yet.
CREATE TABLE tbl_temporales (
  id_serie INT NOT NULL,
  id_pedido INT NOT NULL,
  id_tpago INT NOT NULL,
  FechaHora DATETIME NULL,
  Monto DECIMAL(20,5) NOT NULL DEFAULT 0,
  PRIMARY KEY (id_serie, id_pedido, id_tpago)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
