-- Closes an executed production lot (frmCierreProduccion, inside its transaction, after it wrote
-- each input's real consumption): the waste of each input (real - theoretical) and its value, the
-- finished quantity really obtained, and the inventory brought to what really happened: the extra
-- consumption and a finished shortfall go out, unused inputs and a finished surplus come back in
-- (vouchers of type 30, adjustments). p_mterm is the reason of the finished item's waste.
DROP PROCEDURE IF EXISTS sp_cerrar_produccion;
DELIMITER $$
CREATE PROCEDURE sp_cerrar_produccion(IN p_id INT, IN p_real DECIMAL(18,5), IN p_usu VARCHAR(60), IN p_mterm INT)
BEGIN
  DECLARE v_estado INT DEFAULT NULL;
  DECLARE v_cierre DATETIME;
  DECLARE v_alm INT;
  DECLARE v_cant DECIMAL(18,5);
  DECLARE v_cunit DECIMAL(18,6);
  DECLARE v_prod VARCHAR(30);
  DECLARE v_lote VARCHAR(60);
  DECLARE v_n INT DEFAULT 0;
  DECLARE v_vs INT DEFAULT 0;
  DECLARE v_vi INT DEFAULT 0;
  DECLARE v_total DECIMAL(18,5) DEFAULT 0;
  DECLARE v_merma DECIMAL(18,5) DEFAULT 0;
  DECLARE v_msg VARCHAR(255);

  SELECT p.estado, p.fecha_cierre, p.id_almacen_destino, p.cant_producida, p.costo_unit_real, r.id_articulo_prod, p.lote
    INTO v_estado, v_cierre, v_alm, v_cant, v_cunit, v_prod, v_lote
    FROM tbl_producciones p JOIN tbl_recetas r ON r.id = p.id_receta
   WHERE p.id = p_id FOR UPDATE;
  IF v_estado IS NULL THEN
    SET v_msg = CONCAT('No existe la producción #', p_id, '.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  IF v_estado <> 1 THEN
    SET v_msg = CONCAT('La producción #', p_id, ' no está ejecutada: no se puede cerrar.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  IF v_cierre IS NOT NULL THEN
    SET v_msg = CONCAT('La producción #', p_id, ' ya está cerrada.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  IF p_real IS NULL OR p_real < 0 THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'La cantidad realmente producida no puede ser negativa.';
  END IF;

  UPDATE tbl_producciones_detalle
     SET cantidad_consumida_real = IFNULL(cantidad_consumida_real, cantidad_consumida),
         merma_real = cantidad_consumida_real - cantidad_consumida,
         costo_merma = GREATEST(cantidad_consumida_real - cantidad_consumida, 0) * costo_unit_snapshot
   WHERE id_produccion = p_id;

  -- Out: extra consumption of the inputs and the finished shortfall.
  SELECT COUNT(*) INTO v_n FROM tbl_producciones_detalle WHERE id_produccion = p_id AND merma_real > 0;
  IF v_n > 0 OR p_real < v_cant THEN
    CALL sp_siguiente_voucher(v_alm, 'Salida', v_vs);
    INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Estado, Usuario, Comentarios)
    VALUES (v_alm, 'Salida', v_vs, 30, NOW(), CONCAT('PROD-', p_id), v_lote, 1, p_usu, CONCAT('Cierre de la producción #', p_id));
    INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
    SELECT v_alm, 'Salida', 30, v_vs, ROW_NUMBER() OVER (ORDER BY sec), id_insumo, merma_real, 0, 1, 1
      FROM tbl_producciones_detalle WHERE id_produccion = p_id AND merma_real > 0;
    IF p_real < v_cant THEN
      INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
      VALUES (v_alm, 'Salida', 30, v_vs, v_n + 1, v_prod, v_cant - p_real, 0, 1, 1);
    END IF;
  END IF;

  -- In: inputs not used and the finished surplus.
  SELECT COUNT(*) INTO v_n FROM tbl_producciones_detalle WHERE id_produccion = p_id AND merma_real < 0;
  IF v_n > 0 OR p_real > v_cant THEN
    CALL sp_siguiente_voucher(v_alm, 'Ingreso', v_vi);
    INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Estado, Usuario, Comentarios)
    VALUES (v_alm, 'Ingreso', v_vi, 30, NOW(), CONCAT('PROD-', p_id), v_lote, 1, p_usu, CONCAT('Cierre de la producción #', p_id));
    INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
    SELECT v_alm, 'Ingreso', 30, v_vi, ROW_NUMBER() OVER (ORDER BY sec), id_insumo, -merma_real, costo_unit_snapshot, 1, 1
      FROM tbl_producciones_detalle WHERE id_produccion = p_id AND merma_real < 0;
    IF p_real > v_cant THEN
      INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
      VALUES (v_alm, 'Ingreso', 30, v_vi, v_n + 1, v_prod, p_real - v_cant, v_cunit, 1, 1);
    END IF;
  END IF;

  SELECT IFNULL(SUM(cantidad_consumida_real * costo_unit_snapshot), 0), IFNULL(SUM(costo_merma), 0)
    INTO v_total, v_merma
    FROM tbl_producciones_detalle WHERE id_produccion = p_id;
  UPDATE tbl_producciones
     SET cant_producida_real = p_real,
         costo_total_real = v_total,
         costo_unit_real = IF(p_real > 0, v_total / p_real, 0),
         costo_merma_total = v_merma + GREATEST(v_cant - p_real, 0) * v_cunit,
         id_motivo_merma_term = p_mterm,
         fecha_cierre = NOW(), usuario_cierre = p_usu
   WHERE id = p_id;
END$$
DELIMITER ;
