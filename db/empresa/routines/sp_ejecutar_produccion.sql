-- Executes a registered production lot (frmProduccionLote, inside its transaction): explodes the
-- recipe for the quantity produced (inputs x quantity / yield, plus the planned waste), values each
-- input at the warehouse's average cost, takes the inputs out of the warehouse (exit voucher, type 2
-- CONSUMO DE PRODUCCION) and enters the finished item at the cost of its inputs (entry voucher, type 2
-- INGRESO DE PRODUCCION). Not enough stock of an input stops it.
DROP PROCEDURE IF EXISTS sp_ejecutar_produccion;
DELIMITER $$
CREATE PROCEDURE sp_ejecutar_produccion(IN p_id INT)
BEGIN
  DECLARE v_rec INT DEFAULT NULL;
  DECLARE v_alm INT;
  DECLARE v_cant DECIMAL(18,5);
  DECLARE v_estado INT;
  DECLARE v_lote VARCHAR(60);
  DECLARE v_usu VARCHAR(60);
  DECLARE v_prod VARCHAR(30);
  DECLARE v_rend DECIMAL(18,5);
  DECLARE v_falta VARCHAR(200) DEFAULT NULL;
  DECLARE v_total DECIMAL(18,5) DEFAULT 0;
  DECLARE v_vs INT DEFAULT 0;
  DECLARE v_vi INT DEFAULT 0;
  DECLARE v_msg VARCHAR(255);

  SELECT p.id_receta, p.id_almacen_destino, p.cant_producida, p.estado, p.lote, p.id_usuario,
         r.id_articulo_prod, r.rendimiento
    INTO v_rec, v_alm, v_cant, v_estado, v_lote, v_usu, v_prod, v_rend
    FROM tbl_producciones p JOIN tbl_recetas r ON r.id = p.id_receta
   WHERE p.id = p_id FOR UPDATE;
  IF v_rec IS NULL THEN
    SET v_msg = CONCAT('No existe la producción #', p_id, ' o su receta.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  IF v_estado <> 0 THEN
    SET v_msg = CONCAT('La producción #', p_id, ' ya fue ejecutada o anulada.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  IF v_cant <= 0 OR v_rend <= 0 THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'La cantidad a producir y el rendimiento de la receta deben ser mayores que cero.';
  END IF;
  IF NOT EXISTS (SELECT 1 FROM tbl_recetas_detalle WHERE id_receta = v_rec) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'La receta no tiene insumos.';
  END IF;

  INSERT INTO tbl_producciones_detalle (id_produccion, sec, id_insumo, cantidad_consumida, costo_unit_snapshot)
  SELECT p_id, d.sec, d.id_insumo, ROUND(d.cantidad * v_cant / v_rend * (1 + d.merma_pct / 100), 4),
         IFNULL(NULLIF((SELECT s.c_Promedio FROM tbl_stock s WHERE s.id_almacen = v_alm AND s.id_articulo = d.id_insumo), 0),
                fn_costo_real_articulo(d.id_insumo))
    FROM tbl_recetas_detalle d WHERE d.id_receta = v_rec;

  SELECT CONCAT(pd.id_insumo, ' (requiere ', FORMAT(pd.cantidad_consumida, 4), ', hay ', FORMAT(IFNULL(s.Stock_Dispo, 0), 4), ')')
    INTO v_falta
    FROM tbl_producciones_detalle pd
    LEFT JOIN tbl_stock s ON s.id_almacen = v_alm AND s.id_articulo = pd.id_insumo
   WHERE pd.id_produccion = p_id AND pd.cantidad_consumida > IFNULL(s.Stock_Dispo, 0)
   ORDER BY pd.sec LIMIT 1;
  IF v_falta IS NOT NULL THEN
    SET v_msg = CONCAT('Stock insuficiente: ', v_falta, '.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;

  SELECT IFNULL(SUM(cantidad_consumida * costo_unit_snapshot), 0) INTO v_total
    FROM tbl_producciones_detalle WHERE id_produccion = p_id;

  CALL sp_siguiente_voucher(v_alm, 'Salida', v_vs);
  INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Estado, Usuario, Comentarios)
  VALUES (v_alm, 'Salida', v_vs, 2, NOW(), CONCAT('PROD-', p_id), v_lote, 1, v_usu, CONCAT('Consumo de la producción #', p_id));
  INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
  SELECT v_alm, 'Salida', 2, v_vs, pd.sec, pd.id_insumo, pd.cantidad_consumida, 0, 1, 1
    FROM tbl_producciones_detalle pd WHERE pd.id_produccion = p_id AND pd.cantidad_consumida > 0;

  CALL sp_siguiente_voucher(v_alm, 'Ingreso', v_vi);
  INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Estado, Usuario, Comentarios)
  VALUES (v_alm, 'Ingreso', v_vi, 2, NOW(), CONCAT('PROD-', p_id), v_lote, 1, v_usu, CONCAT('Terminado de la producción #', p_id));
  INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
  VALUES (v_alm, 'Ingreso', 2, v_vi, 1, v_prod, v_cant, v_total / v_cant, 1, 1);

  UPDATE tbl_producciones
     SET estado = 1, costo_total_real = v_total, costo_unit_real = v_total / v_cant,
         voucher_salida = v_vs, voucher_ingreso = v_vi
   WHERE id = p_id;
END$$
DELIMITER ;
