-- One row per line of a sales document, with its header: what the UBL builders (Factura21, Boleta21,
-- Ncredito2, NDebito) read.
CREATE OR REPLACE VIEW vw_detalleventa AS
SELECT h.TipDoc AS tipdoc, h.id_terminal AS serie, h.id_venta AS documento, h.Fecha AS fecha, h.Hora AS hora,
       h.id_cliente, h.Cliente, h.id_condpago, h.Moneda AS moneda, h.SubTotal AS subtotal, h.Impuestos AS impuestos,
       h.Total AS total, h.Venta AS venta, h.Anticipos AS anticipos, h.Comentarios AS comentarios,
       h.Observaciones AS observaciones, h.OC AS oc, h.Estado AS estado,
       d.Secuencia AS secuencia, IFNULL(d.Secu_Padre, d.Secuencia) AS secu_padre, d.Flag AS flag, d.id_articulo,
       IFNULL(d.Glosa, a.Descripcion) AS descripcion, IFNULL(u.Abreviatura, a.Umedida) AS umedida, d.Cantidad AS cantidad, d.Precio AS precio,
       d.Subtotal AS subtot, d.Impuestos AS impuest, d.Venta AS ventad,
       -- what the prints read (PdfFacturas/HeaderFooterPageEvent, the 80 mm tickets, Eprint): the line's
       -- amount (Importe) and list price (precioO), its volume, the client's data and the header's
       -- discount, user and payment terms.
       d.Venta AS Importe, d.Precio AS precioO, 0 AS porc_descuento, IFNULL(a.volumen, 0) * d.Cantidad AS Volumen,
       h.Descuentos AS descuentos, h.id_usuario, h.id_vendedor, h.FechaHora AS fechahora,
       IFNULL(NULLIF(h.Cliente, ''), c.Nombre) AS RazonSocial, IFNULL(c.ruc, h.id_cliente) AS ruc,
       c.Direccion AS direccion, c.id_ubigeo, cp.Descripcion AS CondPago, '' AS tramo2,
       -- what the cash closing's detail reads (caja, CierredeCaja): the register and the header's comment.
       h.id_caja, h.Comentarios AS compedido
FROM tbl_ventah h
JOIN tbl_ventad d ON d.TipDoc = h.TipDoc AND d.id_terminal = h.id_terminal AND d.id_venta = h.id_venta
LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
LEFT JOIN tbl_umedida u ON u.id = a.Umedida
LEFT JOIN tbl_clientes c ON c.ruc = h.id_cliente
LEFT JOIN tbl_condpago cp ON cp.id = h.id_condpago;
