-- What each count session found against the warehouse's stock, item by item, valued at the
-- average cost.
CREATE OR REPLACE VIEW vw_tomainventario AS
SELECT d.id_inventario, h.id_almacen, al.Descripcion AS Almacen, z.Zona, h.Fecha,
       d.id_articulo, a.Descripcion, IFNULL(u.Abreviatura, a.Umedida) AS umedida,
       IFNULL(s.Stock_Dispo, 0) AS Stock_sistema, d.Cantidad AS Contado,
       d.Cantidad - IFNULL(s.Stock_Dispo, 0) AS Diferencia,
       IFNULL(s.c_Promedio, 0) AS Costo,
       ROUND((d.Cantidad - IFNULL(s.Stock_Dispo, 0)) * IFNULL(s.c_Promedio, 0), 2) AS Valor_diferencia,
       d.Usuario, d.FechaHora
  FROM tbl_tomainventad d
  JOIN tbl_tomainventah h ON h.id_inventario = d.id_inventario
  LEFT JOIN tbl_almacenes al ON al.id = h.id_almacen
  LEFT JOIN tbl_tomainventaz z ON z.id_Zona = h.id_zona
  LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
  LEFT JOIN tbl_umedida u ON u.id = a.Umedida
  LEFT JOIN tbl_stock s ON s.id_almacen = h.id_almacen AND s.id_articulo = d.id_articulo;
