-- Order register (RegistrodePedidos, DocList, Pedido.Totaliza). Column order matters: the lists
-- read 0 serie, 1 pedido, 2 tdoc, 3 Compromisos and 15 Estado by position.
CREATE OR REPLACE VIEW vw_regpedido AS
SELECT h.id_terminal AS serie, h.id_venta AS pedido, h.TipDoc AS tdoc, IFNULL(h.Compromisos, 'Sin Reserva') AS Compromisos,
       CAST(h.FechaHora AS DATE) AS fecha, TIME_FORMAT(h.FechaHora, '%H:%i:%s') AS hora,
       h.id_cliente, h.Cliente AS RazonSocial, IFNULL(v.Nombres, '') AS vendedor, IFNULL(a.Descripcion, '') AS almacen,
       IFNULL(h.Comentarios, '') AS comentarios, h.SubTotal, h.Descuentos, h.Impuestos, h.Venta AS Total, h.Estado
  FROM tbl_pedidoh h
  LEFT JOIN tbl_vendedores v ON v.id = h.id_vendedor
  LEFT JOIN tbl_almacenes a ON a.id = h.id_almacen;
