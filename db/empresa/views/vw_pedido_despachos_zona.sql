-- Dispatch address of an order (the client address chosen in tbl_pedidoh.dirEntrega) with its ubigeo
-- names and delivery zone; Id is the zone's number, which the A4 invoice prints large.
CREATE OR REPLACE VIEW vw_pedido_despachos_zona AS
SELECT p.id_terminal, p.id_venta, z.Direccion AS direccion, z.Region AS region, z.Provincia AS provincia,
       z.Distrito AS distrito, z.Zona AS zona, z.id_Zona AS Id
  FROM tbl_pedidoh p
  JOIN vw_cliedirecciones_zona z ON z.id_cliente = p.id_cliente AND z.id_direccion = IFNULL(p.dirEntrega, 0);
