-- Credit used by each customer with a limit: open receivables against tbl_cliente_limit_credit;
-- Estado 'Bloqueado' once the limit is reached.
CREATE OR REPLACE VIEW vw_creditoutilizado AS
SELECT l.id_cliente, l.Monto AS Limite,
       IFNULL((SELECT SUM(x.Saldo) FROM tbl_cuentasxcobrarh x WHERE x.id_cliente = l.id_cliente AND x.Estado <> 99), 0) AS Utilizado,
       l.Monto - IFNULL((SELECT SUM(x.Saldo) FROM tbl_cuentasxcobrarh x WHERE x.id_cliente = l.id_cliente AND x.Estado <> 99), 0) AS Disponible,
       IF(IFNULL((SELECT SUM(x.Saldo) FROM tbl_cuentasxcobrarh x WHERE x.id_cliente = l.id_cliente AND x.Estado <> 99), 0) >= l.Monto,
          'Bloqueado', 'Disponible') AS Estado
  FROM tbl_cliente_limit_credit l
 WHERE l.Monto > 0;
