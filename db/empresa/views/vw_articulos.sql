-- Items with their catalogue names; Umedida is the unit's abbreviation (the code when the unit
-- is not in tbl_umedida).
CREATE OR REPLACE VIEW vw_articulos AS
SELECT a.id, a.Descripcion, IFNULL(u.Abreviatura, a.Umedida) AS Umedida, a.EAN,
       t.Descripcion AS Tipo, c.Descripcion AS Categoria, s.Descripcion AS Subcategoria,
       m.Descripcion AS Marca, o.Descripcion AS Modelo, a.id_tax, x.Descripcion AS Impuesto,
       a.Inventariable, a.estado AS Estado
  FROM tbl_articulos a
  LEFT JOIN tbl_umedida u ON u.id = a.Umedida
  LEFT JOIN tbl_tipart t ON t.id = a.id_tipart
  LEFT JOIN tbl_categorias c ON c.id = a.id_categorias
  LEFT JOIN tbl_subcategorias s ON s.id = a.id_subcategoria
  LEFT JOIN tbl_marcas m ON m.id = a.id_marcas
  LEFT JOIN tbl_modelos o ON o.id = a.id_modelo
  LEFT JOIN tbl_tax x ON x.id = a.id_tax;
