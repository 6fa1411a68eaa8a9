-- Which terminal is charging an order right now (one lock row per order; BloqueoPedido).
CREATE TABLE tbl_pedido_bloqueo (
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  usuario VARCHAR(50) NOT NULL,
  equipo VARCHAR(60) NOT NULL,
  fecha_hora DATETIME NOT NULL,
  PRIMARY KEY (id_terminal, id_venta),
  KEY idx_fecha (fecha_hora)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;
