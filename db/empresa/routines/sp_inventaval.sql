-- Revalues the stock at its average cost (c_total = stock x c_Promedio) and reports the total.
DROP PROCEDURE IF EXISTS sp_inventaval;
DELIMITER $$
CREATE PROCEDURE sp_inventaval()
BEGIN
  UPDATE tbl_stock SET c_total = Stock_Dispo * c_Promedio;
  SELECT CONCAT('Inventario valorizado: ', COUNT(*), ' ítem(s) con stock, S/ ', FORMAT(IFNULL(SUM(c_total), 0), 2)) AS Mensaje
    FROM tbl_stock WHERE Stock_Dispo <> 0;
END$$
DELIMITER ;
