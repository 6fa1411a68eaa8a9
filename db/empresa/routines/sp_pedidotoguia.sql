-- Issues the dispatch guide (type 09) of an order: the next number of the series' '09' row, the
-- order's header, transport and lines copied, the order marked guided (Estado 4, 'Guíado') and the
-- step recorded in the document flow (event G). Returns the guide number. An order that already
-- has its guide, a void order or a series without guides is refused.
DROP PROCEDURE IF EXISTS sp_pedidotoguia;
DELIMITER $$
CREATE PROCEDURE sp_pedidotoguia(IN pSerie INT, IN pPedido INT)
BEGIN
  DECLARE vEstado INT DEFAULT NULL;
  DECLARE vGuia INT DEFAULT NULL;
  DECLARE vRef VARCHAR(30);
  DECLARE vMsg VARCHAR(128);
  DECLARE EXIT HANDLER FOR SQLEXCEPTION BEGIN ROLLBACK; RESIGNAL; END;

  SET vRef = CONCAT('Pedido:', fn_lpad_min(pSerie, 3), '-', fn_lpad_min(pPedido, 6));
  SELECT Estado INTO vEstado FROM tbl_pedidoh WHERE id_terminal = pSerie AND id_venta = pPedido;
  IF vEstado IS NULL OR vEstado = 99 THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'El pedido no existe o está anulado';
  END IF;
  IF EXISTS (SELECT 1 FROM tbl_guiash WHERE Comentarios = vRef AND Estado <> 99) THEN
    SET vMsg = CONCAT('El pedido ', pSerie, '-', pPedido, ' ya tiene guía emitida');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = vMsg;
  END IF;

  START TRANSACTION;
  SELECT Correlativo + 1 INTO vGuia FROM tbl_terminales WHERE id = pSerie AND tipdoc = '09' FOR UPDATE;
  IF vGuia IS NULL THEN
    SET vMsg = CONCAT('La serie ', pSerie, ' no tiene correlativo de guías (09)');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = vMsg;
  END IF;

  INSERT INTO tbl_guiash (id_terminal, id_venta, FechaHora, id_cliente, Cliente, SubTotal, Impuestos, Total, id_usuario, id_almacen,
                          id_moneda, FechaPartida, Estado, DirEntrega, Tramo2, Comentarios, id_chofer, id_camion, Compromisos,
                          id_tipmov, PesoBruto, id_condpago, OC)
  SELECT pSerie, vGuia, NOW(), h.id_cliente, h.Cliente, h.SubTotal, h.Impuestos, h.Venta, h.id_usuario, h.id_almacen,
         h.id_moneda, IFNULL(h.FechaPartida, CURDATE()), 2, h.dirEntrega, h.Tramo2, vRef, h.id_chofer, h.id_camion, 'Despachado',
         (SELECT c.id_tipmov FROM tbl_condpago c WHERE c.id = h.Id_condPago),
         IFNULL((SELECT SUM(d.Cantidad * IFNULL(a.peso, 0)) FROM tbl_pedidod d LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
                  WHERE d.id_terminal = h.id_terminal AND d.id_venta = h.id_venta AND d.Estado <> 99), 0),
         h.Id_condPago, h.OC
    FROM tbl_pedidoh h WHERE h.id_terminal = pSerie AND h.id_venta = pPedido;

  INSERT INTO tbl_guiasd (id_terminal, id_venta, Secuencia, id_articulo, id_tax, Cantidad, Precio, SubTotal, Impuestos, Total, Venta, Estado, Compromiso, Comentarios)
  SELECT pSerie, vGuia, d.Secuencia, d.id_articulo, d.id_tax, d.Cantidad, d.Precio, d.SubTotal, d.Impuestos, d.Total, d.Venta, 2, d.Compromiso, d.Comentarios
    FROM tbl_pedidod d
    LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
   WHERE d.id_terminal = pSerie AND d.id_venta = pPedido AND d.Estado <> 99 AND d.Cantidad > 0 AND IFNULL(a.id_tipart, '') <> '91';

  UPDATE tbl_terminales SET Correlativo = vGuia WHERE id = pSerie AND tipdoc = '09';
  UPDATE tbl_pedidoh SET Estado = IF(Estado < 4, 4, Estado), Compromisos = 'Guíado' WHERE id_terminal = pSerie AND id_venta = pPedido;
  INSERT IGNORE INTO tbl_flujodocumentos (Evento, Fecha, TDPedido, SeriePedido, NumeroPedido, TDAnterior, SerieAnterior, NumeroAnterior, TipDoc, SerieDoc, NumeroDoc)
  VALUES ('G', NOW(), 'PD', pSerie, pPedido, 'PD', pSerie, pPedido, '09', pSerie, vGuia);
  COMMIT;
  SELECT vGuia AS Guia;
END$$
DELIMITER ;
