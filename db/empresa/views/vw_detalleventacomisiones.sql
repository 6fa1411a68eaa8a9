-- Sales register, commissions mode (RegistrodeVentas, dtModo 2): one row per sold line (Flag P) of the
-- invoices and receipts not voided, with its salesperson, value before tax, the article's commission
-- rate and the commission it earns (as frmCalcularComisiones computes it). fechavoucher is the issue date.
CREATE OR REPLACE VIEW vw_detalleventacomisiones AS
SELECT h.Fecha AS fechavoucher, h.TipDoc AS tipdoc, h.id_terminal AS serie, h.id_venta AS documento,
       h.id_cliente, IFNULL(c.Nombre, h.Cliente) AS RazonSocial, c.Comercial AS comercial,
       h.id_vendedor, v.Nombres AS vendedor,
       d.Secuencia AS secuencia, d.id_articulo, IFNULL(d.Glosa, a.Descripcion) AS descripcion, d.Cantidad AS cantidad,
       d.Subtotal AS ValorVenta, IFNULL(a.comision, 0) AS Porcentaje, ROUND(d.Subtotal * IFNULL(a.comision, 0) / 100, 2) AS Comision
FROM tbl_ventah h
JOIN tbl_ventad d ON d.TipDoc = h.TipDoc AND d.id_terminal = h.id_terminal AND d.id_venta = h.id_venta
LEFT JOIN tbl_clientes c ON c.ruc = h.id_cliente
LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
LEFT JOIN tbl_vendedores v ON v.id = h.id_vendedor
WHERE h.TipDoc IN ('01', '03') AND h.Estado <> 99 AND d.Flag = 'P';
