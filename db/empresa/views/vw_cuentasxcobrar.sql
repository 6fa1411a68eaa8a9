-- Receivables with customer, payment term and balance. Column order matters: Registrodecuentasporcobrar
-- reads positions 0 tipdoc, 1 serie, 2 documento, 5 id_cliente, 6 RazonSocial, 11 Saldo, 14 Estado.
-- Vendedor is the salesperson's name (reporteCobrarVendedor lists it and looks the mail up by it).
CREATE OR REPLACE VIEW vw_cuentasxcobrar AS
SELECT h.tipdoc, h.id_terminal AS serie, h.id_venta AS documento,
       IFNULL(cp.Descripcion, 'CREDITO') AS TipoVenta, h.FechaHora, h.id_cliente,
       IFNULL(c.Nombre, '') AS RazonSocial, IFNULL(c.Comercial, '') AS Comercial, h.Vence,
       h.Total, h.Abono, h.Saldo, IFNULL(mo.Simbolo, h.Moneda) AS Moneda, IFNULL(ve.Nombres, h.id_vendedor) AS Vendedor,
       h.Estado, h.id_terminal, h.id_venta
  FROM tbl_cuentasxcobrarh h
  LEFT JOIN tbl_clientes c ON c.ruc = h.id_cliente
  LEFT JOIN tbl_condpago cp ON cp.id = h.id_condpago
  LEFT JOIN tbl_monedas mo ON mo.id = h.Moneda
  LEFT JOIN tbl_vendedores ve ON ve.id = h.id_vendedor;
