-- Physical count sessions. TomaInventarios reads the first column (the session) and the eighth
-- (Fecha) by position.
CREATE OR REPLACE VIEW vw_tomainventarioh AS
SELECT h.id_inventario, h.id_almacen, al.Descripcion AS Almacen, h.id_zona, z.Zona,
       h.Comentario AS Descripcion, h.Responsable, h.Fecha, h.Hora, s.estado AS Estado,
       (SELECT COUNT(*) FROM tbl_tomainventad d WHERE d.id_inventario = h.id_inventario) AS Items
  FROM tbl_tomainventah h
  LEFT JOIN tbl_almacenes al ON al.id = h.id_almacen
  LEFT JOIN tbl_tomainventaz z ON z.id_Zona = h.id_zona
  LEFT JOIN tbl_tomainventas s ON s.Id = h.Estado;
