-- Modifier options chosen for an order line (id_terminal, id_venta, secuencia), with the name
-- and extra price they had when chosen.
CREATE TABLE tbl_pedidod_modificadores (
  id INT NOT NULL AUTO_INCREMENT,
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  secuencia INT NOT NULL,
  id_opcion INT NOT NULL,
  nombre VARCHAR(60) NULL,
  precio_extra DECIMAL(14,4) NOT NULL DEFAULT 0,
  PRIMARY KEY (id),
  KEY ix_pedidod_modificadores (id_terminal, id_venta, secuencia)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
