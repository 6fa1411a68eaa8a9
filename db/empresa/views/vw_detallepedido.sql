-- One row per line of an order with its header, client and currency: what the order prints read
-- (OrderPDF, HeaderPedidoPageEvent, TiketPedido80mm, EscPosDocumentoVenta) and what the point of sale
-- reloads (BDTools). Importe is the line's amount after its discount (Descuentod); the header amounts
-- (SubTotal, Impuestos, Descuentos, Total, Venta) repeat on every line; Moneda is the currency's name.
CREATE OR REPLACE VIEW vw_detallepedido AS
SELECT IFNULL(h.TipDoc, 'PD') AS tipdoc, h.id_terminal AS serie, h.id_venta AS documento,
       CAST(h.FechaHora AS DATE) AS Fecha, TIME_FORMAT(h.FechaHora, '%H:%i') AS Hora, h.FechaHora,
       h.id_cliente, IFNULL(c.ruc, h.id_cliente) AS ruc, IFNULL(NULLIF(h.Cliente, ''), c.Nombre) AS Cliente,
       c.Nombre AS nombre, c.Direccion AS direccion, c.id_ubigeo, c.Contacto AS contacto, c.Telefonos AS telefonos,
       c.email, h.diferido, h.FechaDespacho, h.Tramo2, h.id_almacen AS almacen, h.Estado, CAST(NULL AS BINARY) AS icono,
       h.id_vendedor, h.Id_listaprecios AS id_listaprecios, h.id_moneda, IFNULL(mo.Descripcion, 'Soles') AS Moneda,
       h.Id_condPago AS condiciones_pago, h.OC,
       h.SubTotal, h.Impuestos, h.Descuentos, h.Total, h.Venta,
       d.Secuencia AS secuencia, IFNULL(d.Secu_Padre, d.Secuencia) AS secu_padre, d.Flag AS flag,
       d.id_articulo, IFNULL(a.Descripcion, d.id_articulo) AS Descripcion, IFNULL(u.Abreviatura, a.Umedida) AS umedida,
       d.Cantidad AS cantidad, d.Precio AS precio, d.PrecioO AS precioO, d.Porc_Descuento AS porc_descuento,
       d.Descuentos AS Descuentod, d.Venta AS Importe, IFNULL(d.Comentarios, '') AS observaciones,
       IFNULL(d.Comentarios, '') AS comentarios
FROM tbl_pedidoh h
JOIN tbl_pedidod d ON d.id_terminal = h.id_terminal AND d.id_venta = h.id_venta
LEFT JOIN tbl_clientes c ON c.ruc = h.id_cliente
LEFT JOIN tbl_monedas mo ON mo.id = h.id_moneda
LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
LEFT JOIN tbl_umedida u ON u.id = a.Umedida
WHERE d.Estado <> 99;
