-- Storage zone of each item per warehouse.
CREATE OR REPLACE VIEW vw_articulo_zona AS
SELECT l.id_material, l.id_almacen AS id_Almacen, al.Descripcion AS Almacen, l.id_zona AS id_Zona, z.Zona
  FROM tbl_articulos_logistica l
  LEFT JOIN tbl_almacenes al ON al.id = l.id_almacen
  LEFT JOIN tbl_tomainventaz z ON z.id_Zona = l.id_zona;
