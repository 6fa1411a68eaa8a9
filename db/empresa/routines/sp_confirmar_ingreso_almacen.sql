-- Confirms a warehouse entry without purchase order (frmIngresoAlmacen, inside its transaction):
-- an entry voucher of type 4 with what arrived net of reception losses, at the unit cost paid,
-- and that cost as the items' last purchase cost. The entry is marked estado=1 with its voucher.
DROP PROCEDURE IF EXISTS sp_confirmar_ingreso_almacen;
DELIMITER $$
CREATE PROCEDURE sp_confirmar_ingreso_almacen(IN p_id INT)
BEGIN
  DECLARE v_alm INT DEFAULT NULL;
  DECLARE v_estado INT;
  DECLARE v_voucher INT DEFAULT 0;
  DECLARE v_msg VARCHAR(200);

  SELECT id_almacen, estado INTO v_alm, v_estado FROM tbl_ingresos_almacen WHERE id = p_id FOR UPDATE;
  IF v_alm IS NULL THEN
    SET v_msg = CONCAT('No existe el ingreso #', p_id, '.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  IF v_estado <> 0 THEN
    SET v_msg = CONCAT('El ingreso #', p_id, ' ya fue confirmado.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;

  CALL sp_siguiente_voucher(v_alm, 'Ingreso', v_voucher);
  INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Socio, Estado, Usuario)
  SELECT v_alm, 'Ingreso', v_voucher, 4, NOW(), CONCAT('ING-', i.id),
         IF(i.tipo_origen = 'SIN_COMPROBANTE', 'SIN COMPROBANTE',
            CONCAT(IFNULL(i.tipo_comprobante, ''), ' ', IFNULL(i.serie_comprobante, ''), '-', IFNULL(i.numero_comprobante, ''))),
         i.nombre_proveedor, 1, IFNULL(i.id_usuario_recepcion, IFNULL(@app_user, SUBSTRING_INDEX(USER(), '@', 1)))
    FROM tbl_ingresos_almacen i WHERE i.id = p_id;
  INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
  SELECT v_alm, 'Ingreso', 4, v_voucher, d.sec, d.id_articulo, d.cantidad - d.merma_recepcion, d.costo_unit, 1, 1
    FROM tbl_ingresos_almacen_detalle d
   WHERE d.id_ingreso = p_id AND d.cantidad - d.merma_recepcion > 0 ORDER BY d.sec;
  UPDATE tbl_articulos a JOIN tbl_ingresos_almacen_detalle d ON d.id_articulo = a.id AND d.id_ingreso = p_id
     SET a.costo_ultimo = d.costo_unit
   WHERE d.costo_unit > 0;
  UPDATE tbl_ingresos_almacen SET estado = 1, Voucher = v_voucher WHERE id = p_id;
END$$
DELIMITER ;
