-- Receivable balances as they stood on a date: documents issued up to pFecha with the collections
-- dated up to pFecha (Registrodecuentasporcobrar, mode 4: Saldo at position 10).
DELIMITER $$
CREATE PROCEDURE sp_xcobrar_afecha(IN pFecha DATE)
BEGIN
  SELECT t.tipdoc, t.serie, t.documento, t.FechaHora, t.Vence, t.id_cliente, t.RazonSocial, t.Vendedor,
         t.Total, t.Abono, t.Total - IF(t.Total < 0, -1, 1) * t.Abono AS Saldo
    FROM (SELECT h.tipdoc, h.id_terminal AS serie, h.id_venta AS documento, h.FechaHora, h.Vence, h.id_cliente,
                 IFNULL(c.Nombre, '') AS RazonSocial, h.id_vendedor AS Vendedor, h.Total,
                 (SELECT IFNULL(SUM(d.Monto), 0) FROM tbl_cuentasxcobrard d
                   WHERE d.tipdoc = h.tipdoc AND d.id_terminal = h.id_terminal AND d.id_venta = h.id_venta
                     AND d.fecha <= pFecha) AS Abono
            FROM tbl_cuentasxcobrarh h
            LEFT JOIN tbl_clientes c ON c.ruc = h.id_cliente
           WHERE DATE(h.FechaHora) <= pFecha) t
   WHERE t.Total - IF(t.Total < 0, -1, 1) * t.Abono <> 0
   ORDER BY t.Vence DESC, t.tipdoc, t.serie, t.documento;
END$$
DELIMITER ;
