-- Items of each price list, with the average cost over all warehouses and the margin of the price
-- without tax over that cost (0.25 = 25%).
CREATE OR REPLACE VIEW vw_listapreciosd AS
SELECT p.id AS Id, p.Id_Articulo, a.Descripcion, IFNULL(u.Abreviatura, a.Umedida) AS UMedida,
       p.Valv, p.Igv, p.Precio, p.dscto, p.Valvd, p.preciod,
       IFNULL(c.c_promedio, 0) AS c_promedio,
       CASE WHEN p.Valv > 0 THEN (p.Valv - IFNULL(c.c_promedio, 0)) / p.Valv ELSE 0 END AS margen
  FROM tbl_listadepreciosdn p
  LEFT JOIN tbl_articulos a ON a.id = p.Id_Articulo
  LEFT JOIN tbl_umedida u ON u.id = a.Umedida
  LEFT JOIN (SELECT id_articulo,
                    CASE WHEN SUM(Stock_Dispo) > 0 THEN SUM(c_total) / SUM(Stock_Dispo) ELSE MAX(c_Promedio) END AS c_promedio
               FROM tbl_stock GROUP BY id_articulo) c ON c.id_articulo = p.Id_Articulo;
