-- Collection voucher lines with document, customer, method and bank account (RegistrodeVouchers,
-- VoucherBancario). The voucher number is the first column.
CREATE OR REPLACE VIEW vw_cuentasxcobrarabonos AS
SELECT d.voucher, d.sec, d.fecha AS Fecha, d.tipdoc, d.id_terminal AS serie, d.id_venta AS documento,
       h.id_cliente, h.id_cliente AS RUC, IFNULL(c.Nombre, '') AS RazonSocial, IFNULL(c.Comercial, '') AS Comercial,
       d.tippag, IFNULL(m.descripcion, IFNULL(mp.nombre, '')) AS Medio, d.referencia, d.cuenta,
       IFNULL(b.Nombre, '') AS Banco, IFNULL(tc.id_moneda, h.Moneda) AS moneda, IFNULL(mo.Simbolo, '') AS Simbolo,
       d.Monto, d.otros
  FROM tbl_cuentasxcobrard d
  LEFT JOIN tbl_cuentasxcobrarh h ON h.tipdoc = d.tipdoc AND h.id_terminal = d.id_terminal AND h.id_venta = d.id_venta
  LEFT JOIN tbl_clientes c ON c.ruc = h.id_cliente
  LEFT JOIN tbl_metodos m ON m.id = d.tippag
  LEFT JOIN tbl_metodospago mp ON mp.id = d.tippag
  LEFT JOIN tbl_tes_cuenta tc ON tc.numero = d.cuenta
  LEFT JOIN tbl_bancos b ON b.id = tc.id_banco
  LEFT JOIN tbl_monedas mo ON mo.id = IFNULL(tc.id_moneda, h.Moneda);
