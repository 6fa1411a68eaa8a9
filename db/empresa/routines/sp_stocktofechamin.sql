-- Same as sp_stocktofecha, up to a minute (yyyy-MM-dd HH:mm, that minute included).
DROP PROCEDURE IF EXISTS sp_stocktoFechamin;
DELIMITER $$
CREATE PROCEDURE sp_stocktoFechamin(IN p_fechahora DATETIME)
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
   WHERE h.FechaHora < p_fechahora + INTERVAL 1 MINUTE
   GROUP BY d.id_almacen, al.Descripcion, d.id_articulo, a.Descripcion, umedida
  HAVING stock <> 0
   ORDER BY descripcion, d.id_almacen;
END$$
DELIMITER ;
