-- Totals of a petty-cash box: amount spent (sum of its lines) and what is left to return.
DELIMITER $$
CREATE PROCEDURE sp_calculacajachica(IN p_id INT)
BEGIN
  SELECT IFNULL(SUM(d.monto), 0) AS Gastado,
         h.MontoEntregado - IFNULL(SUM(d.monto), 0) AS Devolver
    FROM tbl_cajachicah h
    LEFT JOIN tbl_cajachicad d ON d.id = h.id
   WHERE h.id = p_id
   GROUP BY h.id, h.MontoEntregado;
END$$
DELIMITER ;
