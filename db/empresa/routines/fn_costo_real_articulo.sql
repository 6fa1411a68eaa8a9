-- Real unit cost of an item: its average over the warehouses that hold it (stock value / stock),
-- else the last average known, else its last purchase cost, else its standard cost.
DROP FUNCTION IF EXISTS fn_costo_real_articulo;
DELIMITER $$
CREATE FUNCTION fn_costo_real_articulo(p_id VARCHAR(30)) RETURNS DECIMAL(18,6)
READS SQL DATA
BEGIN
  DECLARE v_costo DECIMAL(18,6) DEFAULT NULL;
  SELECT CASE WHEN SUM(Stock_Dispo) > 0 THEN SUM(c_total) / SUM(Stock_Dispo) END INTO v_costo
    FROM tbl_stock WHERE id_articulo = p_id AND Stock_Dispo > 0;
  IF IFNULL(v_costo, 0) <= 0 THEN
    SELECT MAX(c_Promedio) INTO v_costo FROM tbl_stock WHERE id_articulo = p_id;
  END IF;
  IF IFNULL(v_costo, 0) <= 0 THEN
    SELECT IFNULL(NULLIF(costo_ultimo, 0), costo_estandar) INTO v_costo FROM tbl_articulos WHERE id = p_id;
  END IF;
  RETURN IFNULL(v_costo, 0);
END$$
DELIMITER ;
