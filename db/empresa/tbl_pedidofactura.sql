-- Which sales document (tipdoc, id_serfac, id_factura) was issued from which order or document
-- (tipoori, id_serped, id_pedido): the 80 mm ticket prints the order's consignee from it.
CREATE TABLE tbl_pedidofactura (
  tipdoc VARCHAR(2) NOT NULL,
  id_serfac INT NOT NULL,
  id_factura INT NOT NULL,
  tipoori VARCHAR(2) NOT NULL DEFAULT 'PD',
  id_serped INT NOT NULL,
  id_pedido INT NOT NULL,
  PRIMARY KEY (tipdoc, id_serfac, id_factura, tipoori),
  KEY ix_pedido (id_serped, id_pedido)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
