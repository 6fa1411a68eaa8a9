-- Recomputes Abono and Saldo of one receivable from its collections (a credit note has a negative
-- total, so what is applied to it brings the balance up towards 0).
DELIMITER $$
CREATE PROCEDURE sp_cxc_recalcular(IN pTerminal INT, IN pVenta INT, IN pTipdoc VARCHAR(2))
BEGIN
  UPDATE tbl_cuentasxcobrarh h
     SET h.Abono = (SELECT IFNULL(SUM(d.Monto), 0) FROM tbl_cuentasxcobrard d
                     WHERE d.tipdoc = h.tipdoc AND d.id_terminal = h.id_terminal AND d.id_venta = h.id_venta),
         h.Saldo = h.Total - IF(h.Total < 0, -1, 1) * h.Abono
   WHERE h.tipdoc = pTipdoc AND h.id_terminal = pTerminal AND h.id_venta = pVenta;
END$$
DELIMITER ;
