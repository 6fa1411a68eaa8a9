-- The adjustments a count session calls for: each item whose count differs from the stock, as an
-- entry (sobrante) or an exit (faltante) of the difference.
CREATE OR REPLACE VIEW vw_toma_ajustes_inventario AS
SELECT d.id_inventario, h.id_almacen, al.Descripcion AS Almacen, h.Fecha, d.id_articulo, a.Descripcion,
       IFNULL(s.Stock_Dispo, 0) AS Stock_sistema, d.Cantidad AS Contado,
       CASE WHEN d.Cantidad > IFNULL(s.Stock_Dispo, 0) THEN 'Ingreso' ELSE 'Salida' END AS Clase,
       ABS(d.Cantidad - IFNULL(s.Stock_Dispo, 0)) AS Cantidad_ajuste, IFNULL(s.c_Promedio, 0) AS Costo,
       ROUND(ABS(d.Cantidad - IFNULL(s.Stock_Dispo, 0)) * IFNULL(s.c_Promedio, 0), 2) AS Valor_ajuste
  FROM tbl_tomainventad d
  JOIN tbl_tomainventah h ON h.id_inventario = d.id_inventario
  LEFT JOIN tbl_almacenes al ON al.id = h.id_almacen
  LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
  LEFT JOIN tbl_stock s ON s.id_almacen = h.id_almacen AND s.id_articulo = d.id_articulo
 WHERE d.Cantidad <> IFNULL(s.Stock_Dispo, 0);
