-- Voids an inventory voucher: its lines are deleted (the tbl_inventad triggers put the stock
-- back) and then its header. Returns one message row.
DROP PROCEDURE IF EXISTS Sp_AnularVoucher;
DELIMITER $$
CREATE PROCEDURE Sp_AnularVoucher(IN p_alm INT, IN p_clase VARCHAR(10), IN p_voucher INT)
BEGIN
  DECLARE v_lineas INT DEFAULT 0;
  IF NOT EXISTS (SELECT 1 FROM tbl_inventah WHERE id_almacen = p_alm AND ClaseMov = p_clase AND Voucher = p_voucher) THEN
    SELECT CONCAT('No existe el ', LOWER(p_clase), ' N° ', p_voucher, ' en el almacén ', p_alm, '.') AS Mensaje;
  ELSE
    SELECT COUNT(*) INTO v_lineas FROM tbl_inventad WHERE id_almacen = p_alm AND ClaseMov = p_clase AND Voucher = p_voucher;
    DELETE FROM tbl_inventad WHERE id_almacen = p_alm AND ClaseMov = p_clase AND Voucher = p_voucher;
    DELETE FROM tbl_inventah WHERE id_almacen = p_alm AND ClaseMov = p_clase AND Voucher = p_voucher;
    SELECT CONCAT(p_clase, ' N° ', p_voucher, ' anulado: ', v_lineas, ' línea(s), stock recalculado.') AS Mensaje;
  END IF;
END$$
DELIMITER ;
