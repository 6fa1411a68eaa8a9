-- Copies an order as a new one of the same series (next number), registered (Estado 3), without
-- reservation and dated today, with its lines and transport legs. Returns the new number.
DROP PROCEDURE IF EXISTS sp_replicar_pedido;
DELIMITER $$
CREATE PROCEDURE sp_replicar_pedido(IN pSerie INT, IN pPedido INT)
BEGIN
  DECLARE vNuevo INT DEFAULT NULL;
  DECLARE EXIT HANDLER FOR SQLEXCEPTION BEGIN ROLLBACK; RESIGNAL; END;
  IF NOT EXISTS (SELECT 1 FROM tbl_pedidoh WHERE id_terminal = pSerie AND id_venta = pPedido) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'El pedido a replicar no existe';
  END IF;
  START TRANSACTION;
  SELECT IFNULL(MAX(id_venta), 0) + 1 INTO vNuevo FROM tbl_pedidoh WHERE id_terminal = pSerie FOR UPDATE;
  INSERT INTO tbl_pedidoh (id_terminal, id_venta, FechaHora, id_cliente, Cliente, id_usuario, id_almacen, Estado, TipDoc, Id_listaprecios,
                           id_vendedor, diferido, FechaDespacho, FechaPartida, id_moneda, Id_condPago, OC, Comentarios, dirEntrega, Tramo2,
                           id_camion, id_chofer, modalidad_traslado, id_transp_emp, transbordo, id_transp_emp2, agencia_direccion,
                           recoge_nombre, recoge_doc, recoge_telefono, Compromisos)
  SELECT id_terminal, vNuevo, NOW(), id_cliente, Cliente, id_usuario, id_almacen, 3, TipDoc, Id_listaprecios,
         id_vendedor, diferido, CURDATE(), CURDATE(), id_moneda, Id_condPago, OC, Comentarios, dirEntrega, Tramo2,
         id_camion, id_chofer, modalidad_traslado, id_transp_emp, transbordo, id_transp_emp2, agencia_direccion,
         recoge_nombre, recoge_doc, recoge_telefono, 'Sin Reserva'
    FROM tbl_pedidoh WHERE id_terminal = pSerie AND id_venta = pPedido;
  INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, id_padre, Secu_Padre, id_oferta, Flag, Inventario, id_tax,
                           Cantidad, Precio, PrecioO, lprec, Porc_Descuento, Comentarios, Estado)
  SELECT id_terminal, vNuevo, Secuencia, id_articulo, id_padre, Secu_Padre, id_oferta, Flag, Inventario, id_tax,
         Cantidad, Precio, PrecioO, lprec, Porc_Descuento, Comentarios, 1
    FROM tbl_pedidod WHERE id_terminal = pSerie AND id_venta = pPedido AND Estado <> 99;
  INSERT INTO tbl_pedido_tramos (id_terminal, id_venta, orden, modalidad, id_transp_emp, ruc_transp, razon_transp, id_camion, placa, id_chofer,
                                 chofer_nombre, chofer_doc, chofer_licencia, punto_partida, punto_llegada, fecha_traslado, recoge_nombre, recoge_doc, recoge_telefono)
  SELECT id_terminal, vNuevo, orden, modalidad, id_transp_emp, ruc_transp, razon_transp, id_camion, placa, id_chofer,
         chofer_nombre, chofer_doc, chofer_licencia, punto_partida, punto_llegada, CURDATE(), recoge_nombre, recoge_doc, recoge_telefono
    FROM tbl_pedido_tramos WHERE id_terminal = pSerie AND id_venta = pPedido;
  UPDATE tbl_terminales SET Correlativo = vNuevo WHERE id = pSerie AND tipdoc = 'PD' AND Correlativo < vNuevo;
  COMMIT;
  SELECT vNuevo AS Pedido;
END$$
DELIMITER ;
