-- Loads an issued sales document into receivables when it is sold on credit (payment term other
-- than cash 1, free transfer 3 and cash on delivery 11); a credit note (07) enters with a negative total.
-- Called again for the same document it refreshes the header and keeps its collections.
DELIMITER $$
CREATE PROCEDURE sp_Cuentasxcobrar(IN pSerie INT, IN pNumero INT, IN pTipdoc VARCHAR(2))
BEGIN
  INSERT INTO tbl_cuentasxcobrarh (id_terminal, id_venta, tipdoc, id_cliente, FechaHora, Vence, id_condpago,
                                   Moneda, id_vendedor, Total, Abono, Saldo, Estado)
  SELECT v.id_terminal, v.id_venta, v.TipDoc, IFNULL(v.id_cliente, ''), v.FechaHora,
         IFNULL(v.FechaVenc, DATE(v.FechaHora)), v.id_condpago, v.Moneda, v.id_vendedor,
         IF(v.TipDoc = '07', -ABS(v.Venta), v.Venta), 0, IF(v.TipDoc = '07', -ABS(v.Venta), v.Venta), 0
    FROM tbl_ventah v
   WHERE v.id_terminal = pSerie AND v.id_venta = pNumero AND v.TipDoc = pTipdoc
     AND IFNULL(v.Estado, 0) <> 99 AND IFNULL(v.id_condpago, 1) NOT IN (1, 3, 11) AND v.Venta <> 0
  ON DUPLICATE KEY UPDATE id_cliente = VALUES(id_cliente), FechaHora = VALUES(FechaHora), Vence = VALUES(Vence),
         id_condpago = VALUES(id_condpago), Moneda = VALUES(Moneda), id_vendedor = VALUES(id_vendedor),
         Total = VALUES(Total);
  CALL sp_cxc_recalcular(pSerie, pNumero, pTipdoc);
END$$
DELIMITER ;
