-- One row per order line and preparation area (Origen, the item's tbl_menurest area) with its tables:
-- what the area ticket (Eprint.ImpAtencion) reads. Column order matters: it reads Serie (1),
-- Documento (2) and Mesa (31) by position, and filters on the line's Estado (0 = not yet printed).
CREATE OR REPLACE VIEW vw_mesaspedido AS
SELECT 'PD' AS TipDoc, d.id_terminal AS Serie, d.id_venta AS Documento, d.Secuencia, d.id_articulo, d.id_padre,
       d.Secu_Padre, d.id_oferta, d.Flag, d.Inventario, d.id_tax, d.Cantidad, d.Surtida, d.Pendiente, d.Precio,
       d.PrecioO, d.lprec, d.SubTotal, d.Impuestos, d.Porc_Descuento, d.Descuentos, d.Total, d.Venta, d.Compromiso,
       IFNULL(d.Comentarios, '') AS Comentarios, d.Estado, IFNULL(a.Descripcion, d.id_articulo) AS Descripcion,
       r.id_Atencion AS Origen, h.id_cliente, h.Cliente, h.FechaHora,
       IFNULL((SELECT GROUP_CONCAT(m.Descripcion ORDER BY m.id SEPARATOR ', ') FROM tbl_pedidomesa pm
                 JOIN tbl_mesas m ON m.id = pm.id_mesa
                WHERE pm.id_terminal = d.id_terminal AND pm.id_venta = d.id_venta AND pm.Estado = 1), '') AS Mesa
FROM tbl_pedidod d
JOIN tbl_pedidoh h ON h.id_terminal = d.id_terminal AND h.id_venta = d.id_venta
JOIN tbl_menurest r ON r.id_Articulo = d.id_articulo
LEFT JOIN tbl_articulos a ON a.id = d.id_articulo;
