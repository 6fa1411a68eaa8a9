-- Stock per warehouse and item: Stock_real is what is on the shelf, Stock_Comp what orders have
-- taken from it and Stock_Dispo what is left to sell.
CREATE OR REPLACE VIEW vw_stock AS
SELECT s.id_almacen, al.Descripcion AS Almacen, s.id_articulo, a.Descripcion,
       IFNULL(u.Abreviatura, a.Umedida) AS umedida,
       s.Stock_Dispo + s.stock_comp AS Stock_real, s.stock_comp AS Stock_Comp, s.Stock_Dispo,
       s.c_Promedio, s.c_total AS c_Total
  FROM tbl_stock s
  LEFT JOIN tbl_almacenes al ON al.id = s.id_almacen
  LEFT JOIN tbl_articulos a ON a.id = s.id_articulo
  LEFT JOIN tbl_umedida u ON u.id = a.Umedida;
