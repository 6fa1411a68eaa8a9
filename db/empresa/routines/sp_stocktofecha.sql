-- Stock and its value per warehouse and item at the end of a date, rebuilt from the kardex.
DROP PROCEDURE IF EXISTS sp_stocktofecha;
DELIMITER $$
CREATE PROCEDURE sp_stocktofecha(IN p_fecha DATE)
BEGIN
  SELECT d.id_almacen, al.Descripcion AS almacen, d.id_articulo, a.Descripcion AS descripcion,
         IFNULL(u.Abreviatura, a.Umedida) AS umedida,
         ROUND(SUM(CASE WHEN d.ClaseMov = 'Ingreso' THEN d.Cantidad ELSE -d.Cantidad END), 4) AS stock,
         ROUND(SUM(CASE WHEN d.ClaseMov = 'Ingreso' THEN d.Total ELSE -d.Total END), 2) AS valorizado
    FROM tbl_inventad d
    JOIN tbl_inventah h ON h.id_almacen = d.id_almacen AND h.ClaseMov = d.ClaseMov AND h.Voucher = d.Voucher
    LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
    LEFT JOIN tbl_umedida u ON u.id = a.Umedida
    LEFT JOIN tbl_almacenes al ON al.id = d.id_almacen
   WHERE h.FechaHora < p_fecha + INTERVAL 1 DAY
   GROUP BY d.id_almacen, al.Descripcion, d.id_articulo, a.Descripcion, umedida
  HAVING stock <> 0
   ORDER BY descripcion, d.id_almacen;
END$$
DELIMITER ;
