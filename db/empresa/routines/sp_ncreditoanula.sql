-- Credit note (07) cancelling what is left of a sales document: every line's unreturned
-- quantity; it takes up the share of the document not yet credited. Returns the note's number.
DELIMITER $$
CREATE PROCEDURE sp_ncreditoanula(IN pTipo VARCHAR(2), IN pSerie INT, IN pDoc INT, IN pMotivo VARCHAR(200))
BEGIN
  DECLARE vNum INT;
  DECLARE vFactor DECIMAL(12,8);
  SET vFactor = GREATEST(0, 1 - IFNULL((SELECT SUM(factor) FROM tbl_ncfactor WHERE tdo = pTipo AND serieo = pSerie AND correlativoo = pDoc), 0));
  SET vNum = fn_siguiente_nota('07', pSerie);
  INSERT INTO tbl_ventad (id_terminal, id_venta, TipDoc, Secuencia, id_articulo, id_padre, Secu_Padre, Flag, Inventario, Cantidad, Precio, Costo,
                          Total, Subtotal, Impuestos, Venta, Glosa, Saldo)
  SELECT pSerie, vNum, '07', Secuencia, id_articulo, id_padre, Secu_Padre, Flag, Inventario, Saldo, Precio, Costo,
         ROUND(Total * Saldo / Cantidad, 2), ROUND(Subtotal * Saldo / Cantidad, 2), ROUND(Impuestos * Saldo / Cantidad, 2), ROUND(Venta * Saldo / Cantidad, 2),
         Glosa, Saldo
  FROM tbl_ventad WHERE TipDoc = pTipo AND id_terminal = pSerie AND id_venta = pDoc AND Saldo > 0 AND Cantidad > 0;
  INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, Fecha, Hora, FechaHora, id_cliente, Cliente, id_vendedor, id_caja, id_condpago, FechaVenc, Moneda,
                          SubTotal, SubTotalB, Impuestos, Total, Venta, Comentarios, Estado, Usuario)
  SELECT pSerie, vNum, '07', CURDATE(), DATE_FORMAT(NOW(), '%H:%i:%s'), NOW(), h.id_cliente, h.Cliente, h.id_vendedor, h.id_caja, h.id_condpago,
         CURDATE() + INTERVAL IFNULL((SELECT Dias FROM tbl_condpago WHERE id = h.id_condpago), 0) DAY, h.Moneda,
         d.sub, d.sub, d.imp, d.tot, d.ven,
         CONCAT(IF(pTipo = '03', 'B', 'F'), LPAD(pSerie, 3, '0'), '-', LPAD(pDoc, 8, '0'), ':', pMotivo), 0, h.Usuario
  FROM tbl_ventah h,
       (SELECT IFNULL(SUM(Subtotal), 0) sub, IFNULL(SUM(Impuestos), 0) imp, IFNULL(SUM(Total), 0) tot, IFNULL(SUM(Venta), 0) ven
          FROM tbl_ventad WHERE TipDoc = '07' AND id_terminal = pSerie AND id_venta = vNum) d
  WHERE h.TipDoc = pTipo AND h.id_terminal = pSerie AND h.id_venta = pDoc;
  INSERT INTO tbl_ventanc (td, serie, docu, sec, tdo, serieo, docuo, seco, cantidad)
  SELECT '07', pSerie, vNum, Secuencia, pTipo, pSerie, pDoc, Secuencia, Saldo
  FROM tbl_ventad WHERE TipDoc = pTipo AND id_terminal = pSerie AND id_venta = pDoc AND Saldo > 0 AND Cantidad > 0;
  UPDATE tbl_ventad SET Saldo = 0, Devolver = 0 WHERE TipDoc = pTipo AND id_terminal = pSerie AND id_venta = pDoc;
  INSERT INTO tbl_ncfactor (td, serie, correlativo, tdo, serieo, correlativoo, factor) VALUES ('07', pSerie, vNum, pTipo, pSerie, pDoc, vFactor);
  INSERT IGNORE INTO tbl_flujodocumentos (Evento, Fecha, TDAnterior, SerieAnterior, NumeroAnterior, TipDoc, SerieDoc, NumeroDoc)
  VALUES ('NC', NOW(), pTipo, pSerie, pDoc, '07', pSerie, vNum);
  SELECT vNum AS nota;
END $$
DELIMITER ;
