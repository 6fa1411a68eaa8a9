-- Takes an order's goods out of stock for the document that delivers them: one 'Salida' voucher
-- (next number of the warehouse) with the order's inventoried lines, Referencia1 = that document
-- ('01 001-000123', or '09 ...' for a guide), the order's reservation released and its commitment
-- closed ('Finalizado'), and the step recorded in the document flow (event S). Calling it again
-- for the same document only releases the reservation: the exit is never made twice.
DROP PROCEDURE IF EXISTS sp_inventario_salida_pedido;
DELIMITER $$
CREATE PROCEDURE sp_inventario_salida_pedido(IN pSerie INT, IN pPedido INT, IN pAlmacen INT, IN pCondPago INT, IN pMoneda INT,
                                             IN pMotivo VARCHAR(10), IN pSerieDoc INT, IN pDocumento INT, IN pTipDoc VARCHAR(2))
BEGIN
  DECLARE vRef VARCHAR(30);
  DECLARE vVou INT DEFAULT NULL;
  DECLARE EXIT HANDLER FOR SQLEXCEPTION BEGIN ROLLBACK; RESIGNAL; END;

  SET vRef = CONCAT(pTipDoc, ' ', fn_lpad_min(pSerieDoc, 3), '-', fn_lpad_min(pDocumento, 6));
  START TRANSACTION;
  SELECT Voucher INTO vVou FROM tbl_inventah WHERE ClaseMov = 'Salida' AND Referencia1 = vRef LIMIT 1;
  IF vVou IS NULL THEN
    UPDATE tbl_almacenes SET Salidas = Salidas + 1 WHERE id = pAlmacen;
    SELECT Salidas INTO vVou FROM tbl_almacenes WHERE id = pAlmacen;
    INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Socio, Estado, Usuario, Comentarios)
    SELECT pAlmacen, 'Salida', vVou, IF(pMotivo = 'GUIA', 10, 1), NOW(), vRef,
           CONCAT('PD ', fn_lpad_min(pSerie, 3), '-', fn_lpad_min(pPedido, 6)), h.Cliente, 1, LEFT(CURRENT_USER(), 50),
           CONCAT('SALIDA POR ', IF(pMotivo = 'GUIA', 'GUIA', 'VENTA'), ' ', vRef)
      FROM tbl_pedidoh h WHERE h.id_terminal = pSerie AND h.id_venta = pPedido;
    INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, Costo, Total, id_moneda, estado)
    SELECT pAlmacen, 'Salida', IF(pMotivo = 'GUIA', 10, 1), vVou, d.Secuencia, d.id_articulo, d.Cantidad, 0,
           0, 0, IFNULL(pMoneda, 1), 1
      FROM tbl_pedidod d
     WHERE d.id_terminal = pSerie AND d.id_venta = pPedido AND d.Inventario = 1 AND d.Estado <> 99 AND d.Cantidad > 0;
    INSERT IGNORE INTO tbl_flujodocumentos (Evento, Fecha, TDPedido, SeriePedido, NumeroPedido, TDAnterior, SerieAnterior, NumeroAnterior, TipDoc, SerieDoc, NumeroDoc)
    VALUES ('S', NOW(), 'PD', pSerie, pPedido, pTipDoc, pSerieDoc, pDocumento, 'SA', pAlmacen, vVou);
  END IF;
  DELETE FROM tbl_compromisostock WHERE id_terminal = pSerie AND id_correlativo = pPedido AND tipdoc = 'PD';
  UPDATE tbl_pedidod SET Compromiso = 0 WHERE id_terminal = pSerie AND id_venta = pPedido;
  UPDATE tbl_pedidoh SET Compromisos = 'Finalizado' WHERE id_terminal = pSerie AND id_venta = pPedido;
  COMMIT;
END$$
DELIMITER ;
