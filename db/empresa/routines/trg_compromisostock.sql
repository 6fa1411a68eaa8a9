-- Reserved stock leaves the available stock (Stock_Dispo) and is counted in stock_comp; releasing
-- a reservation gives it back.
DELIMITER $$
DROP TRIGGER IF EXISTS trg_compromisostock_ai$$
CREATE TRIGGER trg_compromisostock_ai AFTER INSERT ON tbl_compromisostock FOR EACH ROW
  INSERT INTO tbl_stock (id_almacen, id_articulo, Stock_Dispo, stock_comp) VALUES (NEW.id_almacen, NEW.id_articulo, -NEW.Cantidad, NEW.Cantidad)
  ON DUPLICATE KEY UPDATE Stock_Dispo = Stock_Dispo - NEW.Cantidad, stock_comp = stock_comp + NEW.Cantidad$$
DROP TRIGGER IF EXISTS trg_compromisostock_ad$$
CREATE TRIGGER trg_compromisostock_ad AFTER DELETE ON tbl_compromisostock FOR EACH ROW
  UPDATE tbl_stock SET Stock_Dispo = Stock_Dispo + OLD.Cantidad, stock_comp = stock_comp - OLD.Cantidad
   WHERE id_almacen = OLD.id_almacen AND id_articulo = OLD.id_articulo$$
DELIMITER ;
