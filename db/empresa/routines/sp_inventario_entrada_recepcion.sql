-- Enters a verified reception into stock (called by tg_recepcion_contabilizada, and by
-- frmEditarRecepcion.EjecutarEntradaInventario): an entry voucher of type 1 (COMPRA) in the
-- destination warehouse, Referencia1 the reception, Referencia2 the order, Referencia3 the
-- supplier's invoice, with one line per received item at its cost in soles (line price, or the
-- order price when the line has none, times the reception's exchange rate) plus its share of the
-- order's paid import expenses; tg_inventad moves the stock and re-weights the average cost.
-- p_lineas returns the number of items entered.
DROP PROCEDURE IF EXISTS sp_inventario_entrada_recepcion;
DELIMITER $$
CREATE PROCEDURE sp_inventario_entrada_recepcion(IN p_id_recepcion INT, OUT p_lineas INT)
BEGIN
  DECLARE v_alm INT DEFAULT NULL;
  DECLARE v_oc INT DEFAULT NULL;
  DECLARE v_tc DECIMAL(12,4) DEFAULT 1;
  DECLARE v_valor_oc DECIMAL(18,4) DEFAULT 0;
  DECLARE v_gastos DECIMAL(18,4) DEFAULT 0;
  DECLARE v_factor DECIMAL(18,8) DEFAULT 1;
  DECLARE v_voucher INT DEFAULT 0;

  SET p_lineas = 0;
  SELECT r.id_oc, IFNULL(NULLIF(r.tipo_cambio, 0), 1),
         IFNULL(NULLIF(r.id_almacen_destino, 0),
                (SELECT a.id FROM tbl_almacenes a
                  WHERE CAST(a.id AS CHAR) = TRIM(r.almacen_destino)
                     OR UPPER(TRIM(a.Descripcion)) = UPPER(TRIM(r.almacen_destino)) LIMIT 1))
    INTO v_oc, v_tc, v_alm
    FROM tbl_oc_recepciones r WHERE r.id_recepcion = p_id_recepcion;

  IF v_alm IS NOT NULL AND v_alm > 0 THEN
    -- Paid import expenses of the order, spread over the order's value in soles.
    SELECT IFNULL(SUM(d.cantidad * d.precio_unitario), 0) * v_tc INTO v_valor_oc
      FROM tbl_oc_detalles d WHERE d.id_oc = v_oc;
    SELECT IFNULL(SUM(IFNULL(g.monto_mxn, IFNULL(g.monto, 0) * IFNULL(NULLIF(g.tipo_cambio, 0), 1))), 0) INTO v_gastos
      FROM tbl_oc_gastos_importacion g WHERE g.id_oc = v_oc AND g.estado_gasto = 'PAGADO';
    IF v_valor_oc > 0 THEN SET v_factor = 1 + v_gastos / v_valor_oc; END IF;

    SELECT COUNT(DISTINCT COALESCE(d.id_producto, d.codigo_producto)) INTO p_lineas
      FROM tbl_oc_detalles_recepcion dr JOIN tbl_oc_detalles d ON d.id_detalle = dr.id_detalle_oc
     WHERE dr.id_recepcion = p_id_recepcion AND dr.cantidad_recibida > 0;

    IF p_lineas > 0 THEN
      CALL sp_siguiente_voucher(v_alm, 'Ingreso', v_voucher);
      INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Referencia3, Socio, Estado, Usuario, Comentarios)
      SELECT v_alm, 'Ingreso', v_voucher, 1, NOW(), r.numero_recepcion, o.numero_oc, r.numero_factura, p.nombre, 1,
             IFNULL(r.usuario_verificacion, IFNULL(@app_user, SUBSTRING_INDEX(USER(), '@', 1))),
             CONCAT('Recepción ', r.numero_recepcion, ' de la orden de compra ', IFNULL(o.numero_oc, r.id_oc))
        FROM tbl_oc_recepciones r
        LEFT JOIN tbl_oc_ordenes_compra o ON o.id_oc = r.id_oc
        LEFT JOIN tbl_oc_proveedores p ON p.id_proveedor = o.id_proveedor
       WHERE r.id_recepcion = p_id_recepcion;
      INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
      SELECT v_alm, 'Ingreso', 1, v_voucher, ROW_NUMBER() OVER (ORDER BY x.primera), x.articulo, x.cant, x.valor / x.cant, 1, 1
        FROM (SELECT CAST(COALESCE(d.id_producto, d.codigo_producto) AS CHAR) AS articulo, MIN(d.id_detalle) AS primera,
                     SUM(dr.cantidad_recibida) AS cant,
                     SUM(dr.cantidad_recibida * IFNULL(NULLIF(dr.precio_unitario, 0), IFNULL(d.precio_unitario, 0))) * v_tc * v_factor AS valor
                FROM tbl_oc_detalles_recepcion dr
                JOIN tbl_oc_detalles d ON d.id_detalle = dr.id_detalle_oc
               WHERE dr.id_recepcion = p_id_recepcion AND dr.cantidad_recibida > 0
               GROUP BY articulo) x;
    END IF;
  END IF;
END$$
DELIMITER ;
