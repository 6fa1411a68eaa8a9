-- Items that would go below zero if an entry voucher (or only its line p_sec; '' = the whole
-- voucher) were taken out of stock. An exit voucher never does, so it returns no rows.
DROP PROCEDURE IF EXISTS sp_anulavale;
DELIMITER $$
CREATE PROCEDURE sp_anulavale(IN p_alm INT, IN p_clase VARCHAR(10), IN p_voucher INT, IN p_sec VARCHAR(10))
BEGIN
  SELECT d.id_articulo, a.Descripcion, IFNULL(s.Stock_Dispo, 0) AS Stock, SUM(d.Cantidad) AS Cantidad,
         IFNULL(s.Stock_Dispo, 0) - SUM(d.Cantidad) AS Saldo
    FROM tbl_inventad d
    LEFT JOIN tbl_stock s ON s.id_almacen = d.id_almacen AND s.id_articulo = d.id_articulo
    LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
   WHERE d.id_almacen = p_alm AND d.ClaseMov = p_clase AND d.Voucher = p_voucher AND p_clase = 'Ingreso'
     AND (IFNULL(p_sec, '') = '' OR d.Secuencia = CAST(p_sec AS UNSIGNED))
   GROUP BY d.id_articulo, a.Descripcion, s.Stock_Dispo
  HAVING Saldo < 0;
END$$
DELIMITER ;
