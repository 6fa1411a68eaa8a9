-- Load control (PackingCheck): the goods of each issued sales document, with the guide that
-- carries them.
CREATE OR REPLACE VIEW vw_ventad_packing AS
SELECT v.TipDoc AS tipdoc, v.id_terminal AS serie, v.id_venta AS documento, v.Fecha AS fecha, v.Cliente AS cliente,
       d.Secuencia AS item, d.id_articulo AS codigo, IFNULL(a.Descripcion, d.Glosa) AS descripcion,
       IFNULL(a.Umedida, '') AS umedida, d.Cantidad AS cantidad, a.peso * d.Cantidad AS peso
  FROM tbl_ventah v
  JOIN tbl_ventad d ON d.TipDoc = v.TipDoc AND d.id_terminal = v.id_terminal AND d.id_venta = v.id_venta
  LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
 WHERE v.TipDoc IN ('01', '03') AND v.Estado <> 99 AND d.Inventario = 1;
