-- Which tables an order (id_terminal, id_venta) sits on; several tables joined to one account
-- give several rows. Estado 1 = active link. Column order matters: the point of sale inserts
-- "values(terminal, venta, mesa, 1)".
CREATE TABLE tbl_pedidomesa (
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  id_mesa INT NOT NULL,
  Estado INT NOT NULL DEFAULT 1,
  PRIMARY KEY (id_terminal, id_venta, id_mesa),
  KEY ix_pedidomesa_mesa (id_mesa, Estado)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
