-- Receivables summed per customer (Registrodecuentasporcobrar, mode 3: Saldo at position 5).
CREATE OR REPLACE VIEW vw_cuentasxcobrarcliente AS
SELECT h.id_cliente, IFNULL(c.Nombre, '') AS RazonSocial, IFNULL(c.Comercial, '') AS Comercial,
       COUNT(*) AS Documentos, SUM(h.Total) AS Total, SUM(h.Saldo) AS Saldo, MIN(h.Vence) AS Vence
  FROM tbl_cuentasxcobrarh h
  LEFT JOIN tbl_clientes c ON c.ruc = h.id_cliente
 WHERE h.Saldo <> 0
 GROUP BY h.id_cliente, c.Nombre, c.Comercial;
