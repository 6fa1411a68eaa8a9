-- Enters a verified reception into stock (called by tg_recepcion_contabilizada, and by
-- frmEditarRecepcion.EjecutarEntradaInventario): each received line adds its quantity to the
-- destination warehouse at its cost in soles (line price, or the order price when the line has
-- none, times the reception's exchange rate) plus its share of the order's paid import expenses,
-- and the item's average cost is re-weighted. p_lineas returns the number of items entered.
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

    INSERT INTO tbl_stock (id_almacen, id_articulo, Stock_Dispo, c_Promedio, c_total)
    SELECT v_alm, x.articulo, x.cant, x.valor / x.cant, x.valor
      FROM (SELECT CAST(COALESCE(d.id_producto, d.codigo_producto) AS CHAR) AS articulo,
                   SUM(dr.cantidad_recibida) AS cant,
                   SUM(dr.cantidad_recibida * IFNULL(NULLIF(dr.precio_unitario, 0), IFNULL(d.precio_unitario, 0))) * v_tc * v_factor AS valor
              FROM tbl_oc_detalles_recepcion dr
              JOIN tbl_oc_detalles d ON d.id_detalle = dr.id_detalle_oc
             WHERE dr.id_recepcion = p_id_recepcion AND dr.cantidad_recibida > 0
             GROUP BY articulo) x
    ON DUPLICATE KEY UPDATE
      c_Promedio = IF(Stock_Dispo > 0, (Stock_Dispo * c_Promedio + VALUES(c_total)) / (Stock_Dispo + VALUES(Stock_Dispo)), VALUES(c_Promedio)),
      Stock_Dispo = Stock_Dispo + VALUES(Stock_Dispo),
      c_total = Stock_Dispo * c_Promedio;

    SELECT COUNT(DISTINCT COALESCE(d.id_producto, d.codigo_producto)) INTO p_lineas
      FROM tbl_oc_detalles_recepcion dr JOIN tbl_oc_detalles d ON d.id_detalle = dr.id_detalle_oc
     WHERE dr.id_recepcion = p_id_recepcion AND dr.cantidad_recibida > 0;
  END IF;
END$$
DELIMITER ;
