-- Commission lines with the sale and the salesperson: ExploraComisiones lists and sums it (FechaComision,
-- Nombres, id_vendedor, id_venta, Comision); PDFComisiones/PdfComisionesVendedores read Documento, Emitido,
-- Moneda, ValorVenta, Comision, Cliente, Comentarios.
CREATE OR REPLACE VIEW vw_comisionesliquidacion AS
SELECT CONCAT(c.TipDoc, '-', LPAD(c.id_terminal, 3, '0'), '-', LPAD(c.id_venta, 6, '0')) AS Documento,
       c.FechaComision, c.id_vendedor, IFNULL(v.Nombres, c.id_vendedor) AS Nombres, c.id_venta,
       h.Fecha AS Emitido, IFNULL(m.iso, 'PEN') AS Moneda, h.id_cliente, h.Cliente,
       c.id_articulo, IFNULL(a.Descripcion, '') AS Articulo, c.ValorVenta, c.Porcentaje, c.Comision,
       IFNULL(h.Comentarios, '') AS Comentarios
  FROM tbl_comisiones c
  LEFT JOIN tbl_ventah h ON h.TipDoc = c.TipDoc AND h.id_terminal = c.id_terminal AND h.id_venta = c.id_venta
  LEFT JOIN tbl_vendedores v ON v.id = c.id_vendedor
  LEFT JOIN tbl_monedas m ON m.id = h.Moneda
  LEFT JOIN tbl_articulos a ON a.id = c.id_articulo;
