-- Order lines price themselves and keep their order's totals: Total = Cantidad*Precio for sold
-- lines (Flag P; bonus and set components are free), Descuentos = Total*Porc_Descuento%,
-- Venta = Total-Descuentos, split into SubTotal and Impuestos by the rate of the line's tax
-- (tbl_taxes, the default tax when the line has none). Every change re-adds the order header
-- (tbl_pedidoh) and the line's margin for managers (tbl_pedidomargen: price without tax against
-- the warehouse's average cost).
DROP PROCEDURE IF EXISTS sp_pedido_totaliza;
DROP FUNCTION IF EXISTS fn_factor_impuesto;
DELIMITER $$
CREATE FUNCTION fn_factor_impuesto(pTax INT) RETURNS DECIMAL(8,4)
READS SQL DATA
BEGIN
  DECLARE vF DECIMAL(8,4) DEFAULT NULL;
  SELECT Factor INTO vF FROM tbl_taxes WHERE id_taxes = pTax ORDER BY id DESC LIMIT 1;
  IF vF IS NULL THEN
    SELECT x.Factor INTO vF FROM tbl_taxes x JOIN tbl_tax t ON t.id = x.id_taxes
     WHERE t.Defecto = 1 ORDER BY x.id DESC LIMIT 1;
  END IF;
  RETURN IFNULL(vF, 0);
END$$

CREATE PROCEDURE sp_pedido_totaliza(IN pSerie INT, IN pPedido INT, IN pSec INT)
BEGIN
  UPDATE tbl_pedidoh h
     SET h.SubTotal = (SELECT IFNULL(SUM(d.SubTotal), 0) FROM tbl_pedidod d WHERE d.id_terminal = pSerie AND d.id_venta = pPedido AND d.Estado <> 99),
         h.Impuestos = (SELECT IFNULL(SUM(d.Impuestos), 0) FROM tbl_pedidod d WHERE d.id_terminal = pSerie AND d.id_venta = pPedido AND d.Estado <> 99),
         h.Descuentos = (SELECT IFNULL(SUM(d.Descuentos), 0) FROM tbl_pedidod d WHERE d.id_terminal = pSerie AND d.id_venta = pPedido AND d.Estado <> 99),
         h.Total = (SELECT IFNULL(SUM(d.Total), 0) FROM tbl_pedidod d WHERE d.id_terminal = pSerie AND d.id_venta = pPedido AND d.Estado <> 99),
         h.Venta = (SELECT IFNULL(SUM(d.Venta), 0) FROM tbl_pedidod d WHERE d.id_terminal = pSerie AND d.id_venta = pPedido AND d.Estado <> 99)
   WHERE h.id_terminal = pSerie AND h.id_venta = pPedido;
  DELETE FROM tbl_pedidomargen WHERE id_terminal = pSerie AND id_venta = pPedido AND seq = pSec;
  INSERT INTO tbl_pedidomargen (id_terminal, id_venta, seq, precio, costo, Margen, Factor)
  SELECT d.id_terminal, d.id_venta, d.Secuencia, ROUND(d.SubTotal / d.Cantidad, 4), IFNULL(s.c_Promedio, 0),
         ROUND(d.SubTotal - IFNULL(s.c_Promedio, 0) * d.Cantidad, 2),
         IF(d.SubTotal > 0, ROUND((d.SubTotal - IFNULL(s.c_Promedio, 0) * d.Cantidad) / d.SubTotal, 4), 0)
    FROM tbl_pedidod d
    JOIN tbl_pedidoh h ON h.id_terminal = d.id_terminal AND h.id_venta = d.id_venta
    LEFT JOIN tbl_stock s ON s.id_almacen = h.id_almacen AND s.id_articulo = d.id_articulo
   WHERE d.id_terminal = pSerie AND d.id_venta = pPedido AND d.Secuencia = pSec AND d.Cantidad > 0 AND d.Estado <> 99;
END$$

DROP TRIGGER IF EXISTS trg_pedidod_bi$$
CREATE TRIGGER trg_pedidod_bi BEFORE INSERT ON tbl_pedidod FOR EACH ROW
BEGIN
  SET NEW.Total = IF(NEW.Flag = 'P', ROUND(NEW.Cantidad * NEW.Precio, 2), 0);
  SET NEW.Descuentos = ROUND(NEW.Total * NEW.Porc_Descuento / 100, 2);
  SET NEW.Venta = NEW.Total - NEW.Descuentos;
  SET NEW.SubTotal = ROUND(NEW.Venta / (1 + fn_factor_impuesto(NEW.id_tax) / 100), 2);
  SET NEW.Impuestos = NEW.Venta - NEW.SubTotal;
  IF NEW.PrecioO = 0 THEN SET NEW.PrecioO = NEW.Precio; END IF;
END$$

DROP TRIGGER IF EXISTS trg_pedidod_bu$$
CREATE TRIGGER trg_pedidod_bu BEFORE UPDATE ON tbl_pedidod FOR EACH ROW
BEGIN
  SET NEW.Total = IF(NEW.Flag = 'P', ROUND(NEW.Cantidad * NEW.Precio, 2), 0);
  SET NEW.Descuentos = ROUND(NEW.Total * NEW.Porc_Descuento / 100, 2);
  SET NEW.Venta = NEW.Total - NEW.Descuentos;
  SET NEW.SubTotal = ROUND(NEW.Venta / (1 + fn_factor_impuesto(NEW.id_tax) / 100), 2);
  SET NEW.Impuestos = NEW.Venta - NEW.SubTotal;
END$$

DROP TRIGGER IF EXISTS trg_pedidod_ai$$
CREATE TRIGGER trg_pedidod_ai AFTER INSERT ON tbl_pedidod FOR EACH ROW
  CALL sp_pedido_totaliza(NEW.id_terminal, NEW.id_venta, NEW.Secuencia)$$

DROP TRIGGER IF EXISTS trg_pedidod_au$$
CREATE TRIGGER trg_pedidod_au AFTER UPDATE ON tbl_pedidod FOR EACH ROW
  CALL sp_pedido_totaliza(NEW.id_terminal, NEW.id_venta, NEW.Secuencia)$$

DROP TRIGGER IF EXISTS trg_pedidod_ad$$
CREATE TRIGGER trg_pedidod_ad AFTER DELETE ON tbl_pedidod FOR EACH ROW
  CALL sp_pedido_totaliza(OLD.id_terminal, OLD.id_venta, OLD.Secuencia)$$
DELIMITER ;
