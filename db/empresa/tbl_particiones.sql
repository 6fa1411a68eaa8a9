-- Accounts open on a table: one row per table and order (a split bill gives a table two rows).
-- estado 1 = open. Column order matters: the point of sale inserts "values(mesa, terminal, venta, 1)".
CREATE TABLE tbl_particiones (
  id_mesa INT NOT NULL,
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  estado INT NOT NULL DEFAULT 1,
  PRIMARY KEY (id_mesa, id_terminal, id_venta),
  KEY ix_particiones_pedido (id_terminal, id_venta)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
