-- Debit note (08) for an amount (tax included) with a free description, against a sales
-- document; the tax follows the document's own rate. Returns the note's number.
DELIMITER $$
CREATE PROCEDURE sp_ndebitomanual(IN pTipo VARCHAR(2), IN pSerie INT, IN pDoc INT, IN pMonto DECIMAL(14,2), IN pDescripcion VARCHAR(250), IN pMotivo VARCHAR(200))
BEGIN
  DECLARE vNum INT;
  DECLARE vSub DECIMAL(14,2);
  SELECT ROUND(pMonto * SubTotal / NULLIF(SubTotal + Impuestos, 0), 2) INTO vSub
    FROM tbl_ventah WHERE TipDoc = pTipo AND id_terminal = pSerie AND id_venta = pDoc;
  SET vSub = IFNULL(vSub, pMonto);
  SET vNum = fn_siguiente_nota('08', pSerie);
  INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, Fecha, Hora, FechaHora, id_cliente, Cliente, id_vendedor, id_caja, id_condpago, FechaVenc, Moneda,
                          SubTotal, SubTotalB, Impuestos, Total, Venta, Comentarios, Estado, Usuario)
  SELECT pSerie, vNum, '08', CURDATE(), DATE_FORMAT(NOW(), '%H:%i:%s'), NOW(), id_cliente, Cliente, id_vendedor, id_caja, id_condpago,
         CURDATE() + INTERVAL IFNULL((SELECT Dias FROM tbl_condpago WHERE id = tbl_ventah.id_condpago), 0) DAY, Moneda,
         vSub, vSub, pMonto - vSub, pMonto, pMonto,
         CONCAT(IF(pTipo = '03', 'B', 'F'), LPAD(pSerie, 3, '0'), '-', LPAD(pDoc, 8, '0'), ':', pMotivo), 0, Usuario
  FROM tbl_ventah WHERE TipDoc = pTipo AND id_terminal = pSerie AND id_venta = pDoc;
  INSERT INTO tbl_ventad (id_terminal, id_venta, TipDoc, Secuencia, Flag, Inventario, Cantidad, Precio, Total, Subtotal, Impuestos, Venta, Glosa, Saldo)
  VALUES (pSerie, vNum, '08', 1, 'P', 0, 1, pMonto, pMonto, vSub, pMonto - vSub, pMonto, pDescripcion, 1);
  INSERT IGNORE INTO tbl_flujodocumentos (Evento, Fecha, TDAnterior, SerieAnterior, NumeroAnterior, TipDoc, SerieDoc, NumeroDoc)
  VALUES ('ND', NOW(), pTipo, pSerie, pDoc, '08', pSerie, vNum);
  SELECT vNum AS nota;
END $$
DELIMITER ;
