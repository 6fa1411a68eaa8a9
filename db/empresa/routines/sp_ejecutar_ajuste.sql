-- Posts an approved inventory adjustment (frmAprobarAjustes, inside its transaction): a voucher of
-- the adjustment's class and type 30 in its warehouse, one line per adjustment line. An exit
-- larger than the stock on hand, or an adjustment not APROBADO or already posted, raises an
-- error so the approval is rolled back.
DROP PROCEDURE IF EXISTS sp_ejecutar_ajuste;
DELIMITER $$
CREATE PROCEDURE sp_ejecutar_ajuste(IN p_id INT)
BEGIN
  DECLARE v_alm INT DEFAULT NULL;
  DECLARE v_clase VARCHAR(10);
  DECLARE v_estado VARCHAR(20);
  DECLARE v_voucher_prev INT;
  DECLARE v_voucher INT DEFAULT 0;
  DECLARE v_falta VARCHAR(300) DEFAULT NULL;
  DECLARE v_msg VARCHAR(400);

  SELECT id_almacen, clase, estado, Voucher INTO v_alm, v_clase, v_estado, v_voucher_prev
    FROM tbl_ajustes_inventario WHERE id = p_id FOR UPDATE;
  IF v_alm IS NULL THEN
    SET v_msg = CONCAT('No existe el ajuste #', p_id, '.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  IF v_estado <> 'APROBADO' THEN
    SET v_msg = CONCAT('El ajuste #', p_id, ' no está aprobado (', v_estado, ').');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  IF v_voucher_prev IS NOT NULL THEN
    SET v_msg = CONCAT('El ajuste #', p_id, ' ya se ejecutó (vale ', v_voucher_prev, ').');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;

  IF v_clase = 'Salida' THEN
    SELECT GROUP_CONCAT(CONCAT(x.id_articulo, ' (stock ', FORMAT(x.stock, 2), ', ajuste ', FORMAT(x.cant, 2), ')') SEPARATOR ', ')
      INTO v_falta
      FROM (SELECT d.id_articulo, SUM(d.cantidad) AS cant, IFNULL(MAX(s.Stock_Dispo), 0) AS stock
              FROM tbl_ajustes_inventario_detalle d
              LEFT JOIN tbl_stock s ON s.id_almacen = v_alm AND s.id_articulo = d.id_articulo
             WHERE d.id_ajuste = p_id GROUP BY d.id_articulo) x
     WHERE x.stock < x.cant;
    IF v_falta IS NOT NULL THEN
      SET v_msg = CONCAT('Stock insuficiente para el ajuste: ', v_falta);
      SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
    END IF;
  END IF;

  CALL sp_siguiente_voucher(v_alm, v_clase, v_voucher);
  INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Estado, Usuario, Comentarios)
  SELECT v_alm, v_clase, v_voucher, 30, NOW(), CONCAT('AJ-', a.id), a.motivo, 1,
         IFNULL(a.aprobador, a.solicitante), LEFT(a.justificacion, 500)
    FROM tbl_ajustes_inventario a WHERE a.id = p_id;
  INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
  SELECT v_alm, v_clase, 30, v_voucher, d.sec, d.id_articulo, d.cantidad, d.costo_unit, 1, 1
    FROM tbl_ajustes_inventario_detalle d WHERE d.id_ajuste = p_id ORDER BY d.sec;
  UPDATE tbl_ajustes_inventario SET Voucher = v_voucher, fecha_ejecucion = NOW() WHERE id = p_id;
END$$
DELIMITER ;
