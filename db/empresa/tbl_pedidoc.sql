-- Numbered comments of an order (item 1, 2, ...): the order PDF lists them under the lines.
CREATE TABLE tbl_pedidoc (
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  item INT NOT NULL,
  comentarios VARCHAR(500) NULL,
  PRIMARY KEY (id_terminal, id_venta, item)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
