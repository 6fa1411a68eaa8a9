-- Next voucher number of a class in a warehouse: one past both the warehouse counter (Entradas
-- or Salidas) and the highest voucher stored; the counter is moved to it.
DROP PROCEDURE IF EXISTS sp_siguiente_voucher;
DELIMITER $$
CREATE PROCEDURE sp_siguiente_voucher(IN p_alm INT, IN p_clase VARCHAR(10), OUT p_voucher INT)
BEGIN
  SELECT GREATEST(IF(p_clase = 'Salida', Salidas, Entradas),
                  IFNULL((SELECT MAX(Voucher) FROM tbl_inventah WHERE id_almacen = p_alm AND ClaseMov = p_clase), 0)) + 1
    INTO p_voucher
    FROM tbl_almacenes WHERE id = p_alm FOR UPDATE;
  IF p_clase = 'Salida' THEN
    UPDATE tbl_almacenes SET Salidas = p_voucher WHERE id = p_alm;
  ELSE
    UPDATE tbl_almacenes SET Entradas = p_voucher WHERE id = p_alm;
  END IF;
END$$
DELIMITER ;
