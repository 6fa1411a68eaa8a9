-- Prices the lines of a sales document and totals its header, as order lines are priced:
-- Total = Cantidad*Precio for sold lines (Flag P), Descuentos = Total*Porc_descuento%,
-- Venta = Total-Descuentos; with tax-inclusive prices (pImpuestos = 1) Venta is split into
-- Subtotal and Impuestos by the line's tax rate, otherwise the tax is added on top of Venta.
DROP PROCEDURE IF EXISTS sp_calcularcomprobantes;
DELIMITER $$
CREATE PROCEDURE sp_calcularcomprobantes(IN pSerie INT, IN pNumero INT, IN pTipo VARCHAR(2), IN pImpuestos INT)
BEGIN
  UPDATE tbl_ventad
     SET Total = IF(Flag = 'P', ROUND(Cantidad * Precio, 2), 0),
         Descuentos = ROUND(Total * Porc_descuento / 100, 2),
         Subtotal = IF(IFNULL(pImpuestos, 1) = 1,
                       ROUND((Total - Descuentos) / (1 + fn_factor_impuesto(id_tax) / 100), 2),
                       Total - Descuentos),
         Impuestos = IF(IFNULL(pImpuestos, 1) = 1,
                        (Total - Descuentos) - Subtotal,
                        ROUND(Subtotal * fn_factor_impuesto(id_tax) / 100, 2)),
         Venta = Subtotal + Impuestos
   WHERE id_terminal = pSerie AND id_venta = pNumero AND TipDoc = pTipo;
  UPDATE tbl_ventah h
     SET h.SubTotal = (SELECT IFNULL(SUM(d.Subtotal), 0) FROM tbl_ventad d WHERE d.id_terminal = pSerie AND d.id_venta = pNumero AND d.TipDoc = pTipo),
         h.Impuestos = (SELECT IFNULL(SUM(d.Impuestos), 0) FROM tbl_ventad d WHERE d.id_terminal = pSerie AND d.id_venta = pNumero AND d.TipDoc = pTipo),
         h.Descuentos = (SELECT IFNULL(SUM(d.Descuentos), 0) FROM tbl_ventad d WHERE d.id_terminal = pSerie AND d.id_venta = pNumero AND d.TipDoc = pTipo),
         h.Total = (SELECT IFNULL(SUM(d.Total), 0) FROM tbl_ventad d WHERE d.id_terminal = pSerie AND d.id_venta = pNumero AND d.TipDoc = pTipo),
         h.Venta = (SELECT IFNULL(SUM(d.Venta), 0) FROM tbl_ventad d WHERE d.id_terminal = pSerie AND d.id_venta = pNumero AND d.TipDoc = pTipo)
   WHERE h.id_terminal = pSerie AND h.id_venta = pNumero AND h.TipDoc = pTipo;
END$$
DELIMITER ;
