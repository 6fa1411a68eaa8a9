-- Sales register (RegistrodeVentas): one row per document. Column order matters: the screen reads
-- columns by position (1 serie, 2 documento, 5 and 7 customer document, 17 comentarios,
-- 22 type code, 26 SUNAT answer).
CREATE OR REPLACE VIEW vw_regventas AS
SELECT h.TipDoc AS tipdoc, h.id_terminal AS serie, h.id_venta AS documento, h.Fecha AS fecha, h.Hora AS hora,
       h.id_cliente AS id_cliente, c.id_tipdoc AS TipoDocCliente, h.id_cliente AS ruc,
       IFNULL(c.Nombre, h.Cliente) AS RazonSocial, c.Comercial AS comercial, m.Simbolo AS Moneda,
       h.SubTotal AS SubTotal, h.Impuestos AS Impuestos, h.Total AS Total, p.Descripcion AS CondPago,
       h.Estado AS Estado, h.id_vendedor AS Vendedor, h.Comentarios AS comentarios, h.id_caja AS Caja,
       h.Usuario AS Usuario, h.FechaVenc AS FechaVenc, h.Anticipos AS Anticipos, h.TipDoc AS TipoDocCode,
       h.Observaciones AS Observaciones, h.OC AS OC, f.Hash AS Hash,
       IFNULL(CONCAT(l.codigo, '-', l.envio), '') AS RespuestaSunat
FROM tbl_ventah h
LEFT JOIN tbl_clientes c ON c.ruc = h.id_cliente
LEFT JOIN tbl_monedas m ON m.id = h.Moneda
LEFT JOIN tbl_condpago p ON p.id = h.id_condpago
LEFT JOIN tbl_ventafirmas f ON f.tipdoc = h.TipDoc AND f.id_terminal = h.id_terminal AND f.id_venta = h.id_venta
LEFT JOIN tbl_logsunverificador l ON l.tip = h.TipDoc AND l.serie = h.id_terminal AND l.documento = h.id_venta;
