-- Takes a verified reception back out of stock when it is cancelled (tg_recepcion_contabilizada):
-- each received item leaves the warehouse it entered at its current average cost.
-- p_lineas returns the number of items taken out.
DROP PROCEDURE IF EXISTS sp_inventario_extorno_recepcion;
DELIMITER $$
CREATE PROCEDURE sp_inventario_extorno_recepcion(IN p_id_recepcion INT, OUT p_lineas INT)
BEGIN
  DECLARE v_alm INT DEFAULT NULL;

  SET p_lineas = 0;
  SELECT IFNULL(NULLIF(r.id_almacen_destino, 0),
                (SELECT a.id FROM tbl_almacenes a
                  WHERE CAST(a.id AS CHAR) = TRIM(r.almacen_destino)
                     OR UPPER(TRIM(a.Descripcion)) = UPPER(TRIM(r.almacen_destino)) LIMIT 1))
    INTO v_alm
    FROM tbl_oc_recepciones r WHERE r.id_recepcion = p_id_recepcion;

  IF v_alm IS NOT NULL AND v_alm > 0 THEN
    UPDATE tbl_stock s
      JOIN (SELECT CAST(COALESCE(d.id_producto, d.codigo_producto) AS CHAR) AS articulo,
                   SUM(dr.cantidad_recibida) AS cant
              FROM tbl_oc_detalles_recepcion dr
              JOIN tbl_oc_detalles d ON d.id_detalle = dr.id_detalle_oc
             WHERE dr.id_recepcion = p_id_recepcion AND dr.cantidad_recibida > 0
             GROUP BY articulo) x ON x.articulo = s.id_articulo
       SET s.Stock_Dispo = s.Stock_Dispo - x.cant,
           s.c_total = s.c_total - x.cant * s.c_Promedio
     WHERE s.id_almacen = v_alm;
    SET p_lineas = ROW_COUNT();
  END IF;
END$$
DELIMITER ;
