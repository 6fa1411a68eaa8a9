-- Inventory voucher lines. CostoCompra is the cost typed on entry; Costo and Total are the
-- valuation the triggers give the line (entry cost, or the warehouse average cost on exit), and
-- every insert, change or delete of a line moves tbl_stock.
CREATE TABLE tbl_inventad (
  id_almacen INT NOT NULL,
  ClaseMov VARCHAR(10) NOT NULL,
  id_tipmov INT NULL,
  Voucher INT NOT NULL,
  Secuencia INT NOT NULL,
  id_articulo VARCHAR(30) NOT NULL,
  Cantidad DECIMAL(18,4) NOT NULL DEFAULT 0,
  CostoCompra DECIMAL(18,6) NOT NULL DEFAULT 0,
  Costo DECIMAL(18,6) NOT NULL DEFAULT 0,
  Total DECIMAL(18,4) NOT NULL DEFAULT 0,
  id_moneda INT NOT NULL DEFAULT 1,
  estado TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (id_almacen, ClaseMov, Voucher, Secuencia),
  KEY ix_inventad_articulo (id_articulo, id_almacen)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
