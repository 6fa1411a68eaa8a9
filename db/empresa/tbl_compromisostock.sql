-- Stock reserved for a document (tipdoc 'PD' = order): per warehouse and item (Sp_CompStock);
-- item is the document line the item first stands on (frmStockComprometido lists them in that order).
CREATE TABLE tbl_compromisostock (
  id_terminal INT NOT NULL,
  id_correlativo INT NOT NULL,
  tipdoc VARCHAR(2) NOT NULL,
  id_almacen INT NOT NULL,
  id_articulo VARCHAR(30) NOT NULL,
  item INT NOT NULL DEFAULT 0,
  Cantidad DECIMAL(14,3) NOT NULL DEFAULT 0,
  FechaHora DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (id_terminal, id_correlativo, tipdoc, id_almacen, id_articulo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
