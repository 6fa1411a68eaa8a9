-- Voids an executed production lot (frmAnularProduccion, inside its transaction): what it really
-- consumed goes back into the warehouse at the cost it left with, and what it really produced is
-- taken out again; the lot is marked voided (estado 9) with who, when and why. A finished item that
-- is no longer in the warehouse (already sold or moved) stops the void.
DROP PROCEDURE IF EXISTS sp_anular_produccion;
DELIMITER $$
CREATE PROCEDURE sp_anular_produccion(IN p_id INT, IN p_usu VARCHAR(60), IN p_motivo VARCHAR(255))
BEGIN
  DECLARE v_estado INT DEFAULT NULL;
  DECLARE v_alm INT;
  DECLARE v_cant DECIMAL(18,5);
  DECLARE v_prod VARCHAR(30);
  DECLARE v_lote VARCHAR(60);
  DECLARE v_stock DECIMAL(18,4) DEFAULT 0;
  DECLARE v_vs INT DEFAULT 0;
  DECLARE v_vi INT DEFAULT 0;
  DECLARE v_msg VARCHAR(255);

  SELECT p.estado, p.id_almacen_destino, IFNULL(p.cant_producida_real, p.cant_producida), r.id_articulo_prod, p.lote
    INTO v_estado, v_alm, v_cant, v_prod, v_lote
    FROM tbl_producciones p JOIN tbl_recetas r ON r.id = p.id_receta
   WHERE p.id = p_id FOR UPDATE;
  IF v_estado IS NULL THEN
    SET v_msg = CONCAT('No existe la producción #', p_id, '.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  IF v_estado <> 1 THEN
    SET v_msg = CONCAT('La producción #', p_id, ' no está ejecutada: no hay nada que anular.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  SELECT IFNULL((SELECT Stock_Dispo FROM tbl_stock WHERE id_almacen = v_alm AND id_articulo = v_prod), 0) INTO v_stock;
  IF v_stock < v_cant THEN
    SET v_msg = CONCAT('No se puede anular: la producción ingresó ', FORMAT(v_cant, 3), ' de ', v_prod,
                       ' y en el almacén quedan ', FORMAT(v_stock, 3), '.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;

  IF EXISTS (SELECT 1 FROM tbl_producciones_detalle WHERE id_produccion = p_id
              AND IFNULL(cantidad_consumida_real, cantidad_consumida) > 0) THEN
    CALL sp_siguiente_voucher(v_alm, 'Ingreso', v_vi);
    INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Estado, Usuario, Comentarios)
    VALUES (v_alm, 'Ingreso', v_vi, 2, NOW(), CONCAT('PROD-', p_id), v_lote, 1, p_usu, CONCAT('Anulación de la producción #', p_id, ': ', IFNULL(p_motivo, '')));
    INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
    SELECT v_alm, 'Ingreso', 2, v_vi, ROW_NUMBER() OVER (ORDER BY sec), id_insumo,
           IFNULL(cantidad_consumida_real, cantidad_consumida), costo_unit_snapshot, 1, 1
      FROM tbl_producciones_detalle
     WHERE id_produccion = p_id AND IFNULL(cantidad_consumida_real, cantidad_consumida) > 0;
  END IF;

  IF v_cant > 0 THEN
    CALL sp_siguiente_voucher(v_alm, 'Salida', v_vs);
    INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Estado, Usuario, Comentarios)
    VALUES (v_alm, 'Salida', v_vs, 2, NOW(), CONCAT('PROD-', p_id), v_lote, 1, p_usu, CONCAT('Anulación de la producción #', p_id, ': ', IFNULL(p_motivo, '')));
    INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
    VALUES (v_alm, 'Salida', 2, v_vs, 1, v_prod, v_cant, 0, 1, 1);
  END IF;

  UPDATE tbl_producciones
     SET estado = 9, fecha_anulacion = NOW(), usuario_anulacion = p_usu, motivo_anulacion = p_motivo
   WHERE id = p_id;
END$$
DELIMITER ;
