-- Receives a transfer: the voucher p_voucher of warehouse p_alm that names a destination
-- warehouse (AlmDestino) is mirrored there as a voucher of the other class, line by line at the
-- same cost, and its number is kept in VouDestino. Returns that number (0 if there is nothing to
-- receive: no such transfer, or already received).
DROP PROCEDURE IF EXISTS Sp_validarTransf;
DELIMITER $$
CREATE PROCEDURE Sp_validarTransf(IN p_alm INT, IN p_voucher INT)
BEGIN
  DECLARE v_clase VARCHAR(10) DEFAULT NULL;
  DECLARE v_dest INT DEFAULT 0;
  DECLARE v_clase_dest VARCHAR(10);
  DECLARE v_tipmov INT DEFAULT 20;
  DECLARE v_nuevo INT DEFAULT 0;

  SELECT ClaseMov, AlmDestino INTO v_clase, v_dest FROM tbl_inventah
   WHERE id_almacen = p_alm AND Voucher = p_voucher AND AlmDestino > 0 AND VouDestino = 0
   ORDER BY ClaseMov = 'Salida' DESC LIMIT 1;

  IF v_clase IS NOT NULL THEN
    SET v_clase_dest = IF(v_clase = 'Salida', 'Ingreso', 'Salida');
    CALL sp_siguiente_voucher(v_dest, v_clase_dest, v_nuevo);
    INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2,
                              AlmDestino, VouDestino, Estado, Usuario, Comentarios)
    SELECT v_dest, v_clase_dest, v_nuevo, v_tipmov, NOW(), CONCAT('TRANSF-', p_alm, '-', p_voucher), h.Referencia2,
           p_alm, p_voucher, 1, IFNULL(@app_user, SUBSTRING_INDEX(USER(), '@', 1)), h.Comentarios
      FROM tbl_inventah h WHERE h.id_almacen = p_alm AND h.ClaseMov = v_clase AND h.Voucher = p_voucher;
    INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, id_moneda, estado)
    SELECT v_dest, v_clase_dest, v_tipmov, v_nuevo, d.Secuencia, d.id_articulo, d.Cantidad, d.Costo, d.id_moneda, 1
      FROM tbl_inventad d WHERE d.id_almacen = p_alm AND d.ClaseMov = v_clase AND d.Voucher = p_voucher;
    UPDATE tbl_inventah SET VouDestino = v_nuevo WHERE id_almacen = p_alm AND ClaseMov = v_clase AND Voucher = p_voucher;
  END IF;
  SELECT v_nuevo AS Voucher;
END$$
DELIMITER ;
