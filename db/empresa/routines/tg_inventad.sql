-- Inventory lines keep their voucher header and the stock:
-- before a line is written it gets its header (the first line of a voucher makes it) and its
-- valuation: an entry is valued at the cost typed (CostoCompra), or at the warehouse average when
-- its type does not affect the average; an exit at the warehouse average cost. Total = Cantidad x
-- Costo. After it is written, deleted or changed, sp_stock_aplicar moves tbl_stock.
DROP TRIGGER IF EXISTS tg_inventad_bi;
DROP TRIGGER IF EXISTS tg_inventad_ai;
DROP TRIGGER IF EXISTS tg_inventad_bu;
DROP TRIGGER IF EXISTS tg_inventad_au;
DROP TRIGGER IF EXISTS tg_inventad_ad;
DELIMITER $$
CREATE TRIGGER tg_inventad_bi BEFORE INSERT ON tbl_inventad FOR EACH ROW
BEGIN
  DECLARE v_cp DECIMAL(18,6) DEFAULT 0;
  DECLARE v_prom INT DEFAULT 1;
  INSERT IGNORE INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Estado, Usuario)
  VALUES (NEW.id_almacen, NEW.ClaseMov, NEW.Voucher, NEW.id_tipmov, NOW(), 0,
          IFNULL(@app_user, SUBSTRING_INDEX(USER(), '@', 1)));
  SET v_cp = IFNULL((SELECT c_Promedio FROM tbl_stock WHERE id_almacen = NEW.id_almacen AND id_articulo = NEW.id_articulo), 0);
  IF NEW.ClaseMov = 'Ingreso' THEN
    SET v_prom = IFNULL((SELECT AfectaPromedio FROM tbl_tipmov WHERE id = NEW.id_tipmov AND Clase = NEW.ClaseMov), 1);
    IF NEW.CostoCompra > 0 AND (v_prom = 1 OR v_cp = 0) THEN
      SET NEW.Costo = NEW.CostoCompra;
    ELSE
      SET NEW.Costo = v_cp;
    END IF;
  ELSE
    SET NEW.Costo = v_cp;
  END IF;
  SET NEW.Total = NEW.Cantidad * NEW.Costo;
END$$
CREATE TRIGGER tg_inventad_ai AFTER INSERT ON tbl_inventad FOR EACH ROW
  CALL sp_stock_aplicar(NEW.id_almacen, NEW.id_articulo, NEW.ClaseMov, NEW.id_tipmov, NEW.Cantidad, NEW.Costo, 1)$$
CREATE TRIGGER tg_inventad_bu BEFORE UPDATE ON tbl_inventad FOR EACH ROW
BEGIN
  DECLARE v_cp DECIMAL(18,6) DEFAULT 0;
  DECLARE v_prom INT DEFAULT 1;
  IF NEW.ClaseMov = 'Ingreso' AND NEW.CostoCompra <> OLD.CostoCompra THEN
    SET v_cp = IFNULL((SELECT c_Promedio FROM tbl_stock WHERE id_almacen = NEW.id_almacen AND id_articulo = NEW.id_articulo), 0);
    SET v_prom = IFNULL((SELECT AfectaPromedio FROM tbl_tipmov WHERE id = NEW.id_tipmov AND Clase = NEW.ClaseMov), 1);
    IF NEW.CostoCompra > 0 AND (v_prom = 1 OR v_cp = 0) THEN
      SET NEW.Costo = NEW.CostoCompra;
    END IF;
  END IF;
  SET NEW.Total = NEW.Cantidad * NEW.Costo;
END$$
CREATE TRIGGER tg_inventad_au AFTER UPDATE ON tbl_inventad FOR EACH ROW
BEGIN
  IF NEW.Cantidad <> OLD.Cantidad OR NEW.Costo <> OLD.Costo OR NEW.id_articulo <> OLD.id_articulo
     OR NEW.id_almacen <> OLD.id_almacen OR NEW.ClaseMov <> OLD.ClaseMov THEN
    CALL sp_stock_aplicar(OLD.id_almacen, OLD.id_articulo, OLD.ClaseMov, OLD.id_tipmov, OLD.Cantidad, OLD.Costo, -1);
    CALL sp_stock_aplicar(NEW.id_almacen, NEW.id_articulo, NEW.ClaseMov, NEW.id_tipmov, NEW.Cantidad, NEW.Costo, 1);
  END IF;
END$$
CREATE TRIGGER tg_inventad_ad AFTER DELETE ON tbl_inventad FOR EACH ROW
  CALL sp_stock_aplicar(OLD.id_almacen, OLD.id_articulo, OLD.ClaseMov, OLD.id_tipmov, OLD.Cantidad, OLD.Costo, -1)$$
DELIMITER ;
