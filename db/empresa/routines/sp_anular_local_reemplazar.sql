-- Local void and reissue of an invoice or receipt (01/03) that SUNAT did not take: the original is put
-- in zero (no void sent to SUNAT) and a replacement with the next number of the series, today's date
-- and the same content (sp_anular_local_copia), the same payments and cash box is issued in its place;
-- the goods come back in under the original and go out again under the replacement. Returns the
-- replacement's number as DocNuevo.
DROP PROCEDURE IF EXISTS sp_anular_local_reemplazar;
DELIMITER $$
CREATE PROCEDURE sp_anular_local_reemplazar(IN pTipo VARCHAR(2), IN pSerie INT, IN pNumero INT, IN pUsuario VARCHAR(50))
BEGIN
  DECLARE vNum INT;
  DECLARE vRef VARCHAR(30);
  DECLARE vRefNueva VARCHAR(30);
  DECLARE vAlm INT DEFAULT NULL;
  DECLARE vVou INT DEFAULT NULL;
  DECLARE vEntrada INT;
  DECLARE vSalida INT;
  DECLARE EXIT HANDLER FOR SQLEXCEPTION BEGIN ROLLBACK; RESIGNAL; END;

  IF pTipo NOT IN ('01', '03') THEN SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Solo se reemplazan facturas (01) y boletas (03)'; END IF;
  START TRANSACTION;
  CALL sp_anular_local_copia(pTipo, pSerie, pNumero, pUsuario, vNum);
  SET vRef = CONCAT(pTipo, ' ', fn_lpad_min(pSerie, 3), '-', fn_lpad_min(pNumero, 6));
  SET vRefNueva = CONCAT(pTipo, ' ', fn_lpad_min(pSerie, 3), '-', fn_lpad_min(vNum, 6));

  -- same payments, in the original's cash box (id_caja, copied with the header)
  UPDATE tbl_pagos SET Id_venta = vNum WHERE TipDoc = pTipo AND id_terminal = pSerie AND Id_venta = pNumero;

  -- the original's exit from stock: back in (customer return, 40) and out again for the replacement
  SELECT id_almacen, Voucher INTO vAlm, vVou FROM tbl_inventah WHERE ClaseMov = 'Salida' AND Referencia1 = vRef LIMIT 1;
  IF vVou IS NOT NULL THEN
    CALL sp_siguiente_voucher(vAlm, 'Ingreso', vEntrada);
    INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Socio, Estado, Usuario, Comentarios)
    SELECT vAlm, 'Ingreso', vEntrada, 40, NOW(), vRef, Referencia2, Socio, 1, pUsuario, CONCAT('REINGRESO POR ANULACION ', vRef)
      FROM tbl_inventah WHERE id_almacen = vAlm AND ClaseMov = 'Salida' AND Voucher = vVou;
    INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
    SELECT vAlm, 'Ingreso', 40, vEntrada, Secuencia, id_articulo, Cantidad, Costo, id_moneda, 1
      FROM tbl_inventad WHERE id_almacen = vAlm AND ClaseMov = 'Salida' AND Voucher = vVou;
    CALL sp_siguiente_voucher(vAlm, 'Salida', vSalida);
    INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Socio, Estado, Usuario, Comentarios)
    SELECT vAlm, 'Salida', vSalida, id_tipmov, NOW(), vRefNueva, Referencia2, Socio, 1, pUsuario, CONCAT('SALIDA POR VENTA ', vRefNueva)
      FROM tbl_inventah WHERE id_almacen = vAlm AND ClaseMov = 'Salida' AND Voucher = vVou;
    INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
    SELECT vAlm, 'Salida', id_tipmov, vSalida, Secuencia, id_articulo, Cantidad, 0, id_moneda, 1
      FROM tbl_inventad WHERE id_almacen = vAlm AND ClaseMov = 'Salida' AND Voucher = vVou;
    INSERT IGNORE INTO tbl_flujodocumentos (Evento, Fecha, TDPedido, SeriePedido, NumeroPedido, TDAnterior, SerieAnterior, NumeroAnterior, TipDoc, SerieDoc, NumeroDoc)
    SELECT 'S', NOW(), TDPedido, SeriePedido, NumeroPedido, pTipo, pSerie, vNum, 'SA', vAlm, vSalida
      FROM tbl_flujodocumentos WHERE Evento = 'S' AND TDAnterior = pTipo AND SerieAnterior = pSerie AND NumeroAnterior = pNumero;
  END IF;

  -- document flow: the replacement takes the original's place after the order, and the void links them
  INSERT IGNORE INTO tbl_flujodocumentos (Evento, Fecha, TDPedido, SeriePedido, NumeroPedido, TDAnterior, SerieAnterior, NumeroAnterior, TipDoc, SerieDoc, NumeroDoc)
  SELECT Evento, NOW(), TDPedido, SeriePedido, NumeroPedido, TDAnterior, SerieAnterior, NumeroAnterior, TipDoc, SerieDoc, vNum
    FROM tbl_flujodocumentos WHERE Evento = 'F' AND TipDoc = pTipo AND SerieDoc = pSerie AND NumeroDoc = pNumero;
  INSERT IGNORE INTO tbl_flujodocumentos (Evento, Fecha, TDAnterior, SerieAnterior, NumeroAnterior, TipDoc, SerieDoc, NumeroDoc)
  VALUES ('A', NOW(), pTipo, pSerie, pNumero, pTipo, pSerie, vNum);
  COMMIT;
  SELECT vNum AS DocNuevo;
END$$
DELIMITER ;

-- The part of a local void and reissue that every document type shares (sp_anular_local_reemplazar,
-- sp_anular_local_reemitir_nota), inside their transaction: pNuevo gets the next number of the series,
-- with today's date and the original's header and lines; its receivable, with what was collected or
-- applied on the original, moves to it; the original is put in zero (Estado 99, amounts 0) and its
-- monitor rows read ANULADO. A missing or already void original is refused.
DROP PROCEDURE IF EXISTS sp_anular_local_copia;
DELIMITER $$
CREATE PROCEDURE sp_anular_local_copia(IN pTipo VARCHAR(2), IN pSerie INT, IN pNumero INT, IN pUsuario VARCHAR(50), OUT pNuevo INT)
BEGIN
  DECLARE vEstado INT DEFAULT NULL;
  SELECT Estado INTO vEstado FROM tbl_ventah WHERE TipDoc = pTipo AND id_terminal = pSerie AND id_venta = pNumero FOR UPDATE;
  IF vEstado IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'El documento no existe';
  ELSEIF vEstado = 99 THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'El documento ya está anulado';
  END IF;

  SET pNuevo = fn_siguiente_nota(pTipo, pSerie);
  INSERT INTO tbl_ventah (id_terminal, id_venta, TipDoc, Fecha, Hora, FechaHora, id_cliente, Cliente, id_vendedor, id_caja, id_condpago, FechaVenc,
                          id_almacen, id_listaprecios, Moneda, id_moneda, SubTotal, SubTotalB, Impuestos, Total, Venta, Anticipos, Descuentos, Pago, Comentarios, Observaciones,
                          OC, Estado, Usuario)
  SELECT id_terminal, pNuevo, TipDoc, CURDATE(), DATE_FORMAT(NOW(), '%H:%i:%s'), NOW(), id_cliente, Cliente, id_vendedor, id_caja, id_condpago,
         CURDATE() + INTERVAL DATEDIFF(FechaVenc, Fecha) DAY, id_almacen, id_listaprecios, Moneda, id_moneda, SubTotal, SubTotalB, Impuestos, Total, Venta, Anticipos,
         Descuentos, Pago, Comentarios, Observaciones, OC, Estado, Usuario
    FROM tbl_ventah WHERE TipDoc = pTipo AND id_terminal = pSerie AND id_venta = pNumero;
  INSERT INTO tbl_ventad (id_terminal, id_venta, TipDoc, Secuencia, id_articulo, id_padre, Secu_Padre, Flag, Inventario, Cantidad, Precio, Costo,
                          Total, Subtotal, Impuestos, Venta, Glosa, Saldo, id_oferta, lpre, id_tax, Porc_descuento, Descuentos, id_cliente, Estado)
  SELECT id_terminal, pNuevo, TipDoc, Secuencia, id_articulo, id_padre, Secu_Padre, Flag, Inventario, Cantidad, Precio, Costo,
         Total, Subtotal, Impuestos, Venta, Glosa, Saldo, id_oferta, lpre, id_tax, Porc_descuento, Descuentos, id_cliente, Estado
    FROM tbl_ventad WHERE TipDoc = pTipo AND id_terminal = pSerie AND id_venta = pNumero;

  CALL sp_Cuentasxcobrar(pSerie, pNuevo, pTipo);
  UPDATE tbl_cuentasxcobrard SET id_venta = pNuevo WHERE tipdoc = pTipo AND id_terminal = pSerie AND id_venta = pNumero;
  DELETE FROM tbl_cuentasxcobrarh WHERE tipdoc = pTipo AND id_terminal = pSerie AND id_venta = pNumero;

  UPDATE tbl_ventah SET Estado = 99, SubTotal = 0, SubTotalB = 0, Impuestos = 0, Total = 0, Venta = 0, Anticipos = 0, Descuentos = 0, Pago = 0
   WHERE TipDoc = pTipo AND id_terminal = pSerie AND id_venta = pNumero;
  UPDATE tbl_ventad SET Total = 0, Subtotal = 0, Impuestos = 0, Venta = 0, Descuentos = 0, Saldo = 0, Devolver = 0
   WHERE TipDoc = pTipo AND id_terminal = pSerie AND id_venta = pNumero;
  UPDATE tbl_monitor_sunat_pe SET estado_comprobante = 'ANULADO', usuario_actualizacion = pUsuario, fecha_actualizacion = NOW()
   WHERE tipo_documento = pTipo AND serie = pSerie AND numero = pNumero;
END$$
DELIMITER ;
