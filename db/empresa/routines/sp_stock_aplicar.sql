-- Moves tbl_stock by one inventory line (called by the tbl_inventad triggers): p_signo 1 applies
-- the line, -1 takes it back. An entry of a type that affects the average (or into a warehouse
-- with no average yet) re-weights c_Promedio with the line's cost; c_total follows the stock.
DROP PROCEDURE IF EXISTS sp_stock_aplicar;
DELIMITER $$
CREATE PROCEDURE sp_stock_aplicar(IN p_alm INT, IN p_art VARCHAR(30), IN p_clase VARCHAR(10), IN p_tipmov INT,
                                  IN p_cant DECIMAL(18,4), IN p_costo DECIMAL(18,6), IN p_signo INT)
BEGIN
  DECLARE v_mov DECIMAL(18,4);
  DECLARE v_stk DECIMAL(18,4) DEFAULT 0;
  DECLARE v_cp DECIMAL(18,6) DEFAULT 0;
  DECLARE v_prom INT DEFAULT 1;

  SET v_mov = IF(p_clase = 'Ingreso', 1, -1) * p_signo * p_cant;
  INSERT IGNORE INTO tbl_stock (id_almacen, id_articulo) VALUES (p_alm, p_art);
  SELECT Stock_Dispo, c_Promedio INTO v_stk, v_cp FROM tbl_stock
   WHERE id_almacen = p_alm AND id_articulo = p_art FOR UPDATE;
  SET v_prom = IFNULL((SELECT AfectaPromedio FROM tbl_tipmov WHERE id = p_tipmov AND Clase = p_clase), 1);

  IF p_clase = 'Ingreso' AND p_costo > 0 AND (v_prom = 1 OR v_cp = 0) THEN
    IF v_stk >= 0 AND v_stk + v_mov > 0 THEN
      SET v_cp = (v_stk * v_cp + v_mov * p_costo) / (v_stk + v_mov);
    ELSEIF v_mov > 0 THEN
      SET v_cp = p_costo;
    END IF;
  END IF;

  UPDATE tbl_stock SET Stock_Dispo = v_stk + v_mov, c_Promedio = v_cp, c_total = (v_stk + v_mov) * v_cp
   WHERE id_almacen = p_alm AND id_articulo = p_art;
END$$
DELIMITER ;
