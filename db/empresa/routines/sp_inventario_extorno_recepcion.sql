-- Takes a verified reception back out of stock when it is cancelled (tg_recepcion_contabilizada):
-- an exit voucher of type 30 in the warehouse it entered, with the same references as its entry
-- (Referencia1 the reception, Referencia2 the order), one line per received item; tg_inventad
-- takes them out at the current average cost. p_lineas returns the number of items taken out.
DROP PROCEDURE IF EXISTS sp_inventario_extorno_recepcion;
DELIMITER $$
CREATE PROCEDURE sp_inventario_extorno_recepcion(IN p_id_recepcion INT, OUT p_lineas INT)
BEGIN
  DECLARE v_alm INT DEFAULT NULL;
  DECLARE v_voucher INT DEFAULT 0;

  SET p_lineas = 0;
  SELECT IFNULL(NULLIF(r.id_almacen_destino, 0),
                (SELECT a.id FROM tbl_almacenes a
                  WHERE CAST(a.id AS CHAR) = TRIM(r.almacen_destino)
                     OR UPPER(TRIM(a.Descripcion)) = UPPER(TRIM(r.almacen_destino)) LIMIT 1))
    INTO v_alm
    FROM tbl_oc_recepciones r WHERE r.id_recepcion = p_id_recepcion;

  IF v_alm IS NOT NULL AND v_alm > 0 THEN
    SELECT COUNT(DISTINCT COALESCE(d.id_producto, d.codigo_producto)) INTO p_lineas
      FROM tbl_oc_detalles_recepcion dr JOIN tbl_oc_detalles d ON d.id_detalle = dr.id_detalle_oc
     WHERE dr.id_recepcion = p_id_recepcion AND dr.cantidad_recibida > 0;

    IF p_lineas > 0 THEN
      CALL sp_siguiente_voucher(v_alm, 'Salida', v_voucher);
      INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Referencia3, Socio, Estado, Usuario, Comentarios)
      SELECT v_alm, 'Salida', v_voucher, 30, NOW(), r.numero_recepcion, o.numero_oc, r.numero_factura, p.nombre, 1,
             IFNULL(@app_user, SUBSTRING_INDEX(USER(), '@', 1)),
             CONCAT('Extorno de la recepción ', r.numero_recepcion, ' de la orden de compra ', IFNULL(o.numero_oc, r.id_oc))
        FROM tbl_oc_recepciones r
        LEFT JOIN tbl_oc_ordenes_compra o ON o.id_oc = r.id_oc
        LEFT JOIN tbl_oc_proveedores p ON p.id_proveedor = o.id_proveedor
       WHERE r.id_recepcion = p_id_recepcion;
      INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
      SELECT v_alm, 'Salida', 30, v_voucher, ROW_NUMBER() OVER (ORDER BY x.primera), x.articulo, x.cant, 0, 1, 1
        FROM (SELECT CAST(COALESCE(d.id_producto, d.codigo_producto) AS CHAR) AS articulo, MIN(d.id_detalle) AS primera,
                     SUM(dr.cantidad_recibida) AS cant
                FROM tbl_oc_detalles_recepcion dr
                JOIN tbl_oc_detalles d ON d.id_detalle = dr.id_detalle_oc
               WHERE dr.id_recepcion = p_id_recepcion AND dr.cantidad_recibida > 0
               GROUP BY articulo) x;
    END IF;
  END IF;
END$$
DELIMITER ;
