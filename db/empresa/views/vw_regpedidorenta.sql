-- Order totals with the margin of its lines (tbl_pedidomargen), for managers (Pedido.Totaliza).
CREATE OR REPLACE VIEW vw_regpedidorenta AS
SELECT h.id_terminal AS serie, h.id_venta AS pedido, h.SubTotal, h.Impuestos, h.Descuentos, h.Venta AS Total, h.Estado,
       (SELECT SUM(m.Margen) FROM tbl_pedidomargen m WHERE m.id_terminal = h.id_terminal AND m.id_venta = h.id_venta) AS Margen,
       IF(h.SubTotal > 0, ROUND(IFNULL((SELECT SUM(m.Margen) FROM tbl_pedidomargen m
                                        WHERE m.id_terminal = h.id_terminal AND m.id_venta = h.id_venta), 0) / h.SubTotal, 4), 0) AS Factor
  FROM tbl_pedidoh h;
