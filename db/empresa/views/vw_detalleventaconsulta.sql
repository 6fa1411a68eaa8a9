-- Sales register, detail mode: one row per line with its sale value (Totalv), cost (TotalC)
-- and margin.
CREATE OR REPLACE VIEW vw_detalleventaconsulta AS
SELECT h.TipDoc AS tipdoc, h.id_terminal AS serie, h.id_venta AS documento, h.Fecha AS fecha, h.Hora AS hora,
       h.id_cliente, IFNULL(c.Nombre, h.Cliente) AS RazonSocial, c.Comercial AS comercial,
       d.Secuencia AS secuencia, d.id_articulo, IFNULL(d.Glosa, a.Descripcion) AS descripcion, d.Cantidad AS cantidad,
       d.Precio AS precio, d.Venta AS Totalv, ROUND(d.Cantidad * d.Costo, 2) AS TotalC,
       ROUND(d.Subtotal - d.Cantidad * d.Costo, 2) AS margen, h.Comentarios AS comentarios
FROM tbl_ventah h
JOIN tbl_ventad d ON d.TipDoc = h.TipDoc AND d.id_terminal = h.id_terminal AND d.id_venta = h.id_venta
LEFT JOIN tbl_clientes c ON c.ruc = h.id_cliente
LEFT JOIN tbl_articulos a ON a.id = d.id_articulo;
