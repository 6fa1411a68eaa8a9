-- Reads an input's current real cost from the inventory (fn_costo_real_articulo), keeps it as the
-- cost of the month (tbl_costomovil), sets it on the recipe lines that use the input and
-- recomputes those recipes' totals.
DROP PROCEDURE IF EXISTS sp_recalcular_costo_real;
DELIMITER $$
CREATE PROCEDURE sp_recalcular_costo_real(IN p_insumo VARCHAR(30))
BEGIN
  DECLARE v_costo DECIMAL(18,6);
  SET v_costo = fn_costo_real_articulo(p_insumo);
  INSERT INTO tbl_costomovil (id_articulo, Ejercicio, Periodo, ultimodia, costo)
  VALUES (p_insumo, YEAR(CURDATE()), MONTH(CURDATE()), CURDATE(), v_costo)
  ON DUPLICATE KEY UPDATE ultimodia = VALUES(ultimodia), costo = VALUES(costo);
  UPDATE tbl_recetas_detalle SET costo_real_vigente = v_costo WHERE id_insumo = p_insumo;
  CALL sp_propagar_costo_a_recetas(p_insumo);
END$$
DELIMITER ;
