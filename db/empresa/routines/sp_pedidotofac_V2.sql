-- Issues the sales document (pTipo 01/03) of an order: the next number of the order's series for
-- that type (or pDocumento when given), header and lines copied from the order (due FechaVenc: the payment
-- term's Dias after issue), the order marked invoiced (Estado 5) and the step recorded in the document
-- flow (event F). Returns the number.
-- A void or already invoiced order, or a series without that document type, is refused.
DROP PROCEDURE IF EXISTS sp_pedidotofac_V2;
DELIMITER $$
CREATE PROCEDURE sp_pedidotofac_V2(IN pTipo VARCHAR(2), IN pSerie INT, IN pPedido INT, IN pDocumento INT)
BEGIN
  DECLARE vEstado INT DEFAULT NULL;
  DECLARE vDoc INT DEFAULT NULL;
  DECLARE vMsg VARCHAR(128);
  DECLARE EXIT HANDLER FOR SQLEXCEPTION BEGIN ROLLBACK; RESIGNAL; END;

  SELECT Estado INTO vEstado FROM tbl_pedidoh WHERE id_terminal = pSerie AND id_venta = pPedido;
  IF vEstado IS NULL OR vEstado = 99 THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'El pedido no existe o está anulado';
  ELSEIF vEstado = 5 THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'El pedido ya fue facturado';
  END IF;

  START TRANSACTION;
  IF IFNULL(pDocumento, 0) > 0 THEN
    SET vDoc = pDocumento;
  ELSE
    SELECT Correlativo + 1 INTO vDoc FROM tbl_terminales WHERE id = pSerie AND tipdoc = pTipo FOR UPDATE;
  END IF;
  IF vDoc IS NULL THEN
    SET vMsg = CONCAT('La serie ', pSerie, ' no tiene correlativo para el tipo ', pTipo);
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = vMsg;
  END IF;

  INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, Fecha, Hora, FechaHora, id_cliente, Cliente, id_vendedor, id_condpago, FechaVenc,
                          id_almacen, id_listaprecios, Moneda, SubTotal, Impuestos, Total, Venta, Comentarios, OC, Estado, Usuario)
  SELECT pSerie, vDoc, pTipo, CURDATE(), DATE_FORMAT(NOW(), '%H:%i:%s'), NOW(), h.id_cliente, h.Cliente, h.id_vendedor, h.Id_condPago,
         CURDATE() + INTERVAL IFNULL((SELECT Dias FROM tbl_condpago WHERE id = h.Id_condPago), 0) DAY, IFNULL(h.id_almacen, 1), IFNULL(h.Id_listaprecios, 1),
         IFNULL(h.id_moneda, 1), h.SubTotal, h.Impuestos, h.Total, h.Venta,
         CONCAT('Pedido:', fn_lpad_min(h.id_terminal, 3), '-', fn_lpad_min(h.id_venta, 6)), h.OC, 1, h.id_usuario
    FROM tbl_pedidoh h WHERE h.id_terminal = pSerie AND h.id_venta = pPedido;

  INSERT INTO tbl_ventad (id_terminal, id_venta, TipDoc, Secuencia, id_articulo, id_padre, Secu_Padre, Flag, Inventario,
                          Cantidad, Precio, Costo, Total, Subtotal, Impuestos, Venta, Glosa)
  SELECT pSerie, vDoc, pTipo, d.Secuencia, d.id_articulo, d.id_padre, d.Secu_Padre, d.Flag, d.Inventario,
         d.Cantidad, d.Precio, IFNULL(s.c_Promedio, 0), d.Total, d.SubTotal, d.Impuestos, d.Venta, a.Descripcion
    FROM tbl_pedidod d
    JOIN tbl_pedidoh h ON h.id_terminal = d.id_terminal AND h.id_venta = d.id_venta
    LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
    LEFT JOIN tbl_stock s ON s.id_almacen = h.id_almacen AND s.id_articulo = d.id_articulo
   WHERE d.id_terminal = pSerie AND d.id_venta = pPedido AND d.Estado <> 99 AND d.Cantidad > 0;

  UPDATE tbl_terminales SET Correlativo = vDoc WHERE id = pSerie AND tipdoc = pTipo AND Correlativo < vDoc;
  UPDATE tbl_pedidoh SET Estado = 5 WHERE id_terminal = pSerie AND id_venta = pPedido;
  INSERT IGNORE INTO tbl_flujodocumentos (Evento, Fecha, TDPedido, SeriePedido, NumeroPedido, TDAnterior, SerieAnterior, NumeroAnterior, TipDoc, SerieDoc, NumeroDoc)
  VALUES ('F', NOW(), 'PD', pSerie, pPedido, 'PD', pSerie, pPedido, pTipo, pSerie, vDoc);
  COMMIT;
  SELECT vDoc AS Documento;
END$$
DELIMITER ;
