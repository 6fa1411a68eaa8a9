-- Summary of the count sessions dated between two days: items counted, units found, surplus and
-- shortage against the stock, and the value of the net difference at average cost.
DROP PROCEDURE IF EXISTS sp_resumen_toma_conteo;
DELIMITER $$
CREATE PROCEDURE sp_resumen_toma_conteo(IN p_desde DATE, IN p_hasta DATE)
BEGIN
  SELECT h.id_inventario, h.Fecha, al.Descripcion AS Almacen, z.Zona, h.Responsable, st.estado AS Estado,
         COUNT(d.id_articulo) AS Items, IFNULL(SUM(d.Cantidad), 0) AS Contado,
         IFNULL(SUM(GREATEST(d.Cantidad - IFNULL(s.Stock_Dispo, 0), 0)), 0) AS Sobrante,
         IFNULL(SUM(GREATEST(IFNULL(s.Stock_Dispo, 0) - d.Cantidad, 0)), 0) AS Faltante,
         ROUND(IFNULL(SUM((d.Cantidad - IFNULL(s.Stock_Dispo, 0)) * IFNULL(s.c_Promedio, 0)), 0), 2) AS Valor_diferencia
    FROM tbl_tomainventah h
    LEFT JOIN tbl_tomainventad d ON d.id_inventario = h.id_inventario
    LEFT JOIN tbl_stock s ON s.id_almacen = h.id_almacen AND s.id_articulo = d.id_articulo
    LEFT JOIN tbl_almacenes al ON al.id = h.id_almacen
    LEFT JOIN tbl_tomainventaz z ON z.id_Zona = h.id_zona
    LEFT JOIN tbl_tomainventas st ON st.Id = h.Estado
   WHERE h.Fecha BETWEEN p_desde AND p_hasta
   GROUP BY h.id_inventario, h.Fecha, al.Descripcion, z.Zona, h.Responsable, st.estado
   ORDER BY h.Fecha, h.id_inventario;
END$$
DELIMITER ;
