-- Enters an order's collected payments (tbl_pagosp) in the open register of its series, one
-- cash-movement line per payment method, once per order and document type (CobrarCaja also
-- creates this procedure when it is missing).
DROP PROCEDURE IF EXISTS sp_caja_consolidado;
DELIMITER $$
CREATE PROCEDURE sp_caja_consolidado(IN pSerie INT, IN pPedido INT, IN pTip CHAR(2))
BEGIN
  DECLARE vCaja INT DEFAULT 0;
  DECLARE vSec INT DEFAULT 0;
  START TRANSACTION;
  SELECT id INTO vCaja FROM tbl_cajah WHERE estado=0 AND serie=pSerie ORDER BY id DESC LIMIT 1 FOR UPDATE;
  IF IFNULL(vCaja,0) > 0 THEN
    IF NOT EXISTS(SELECT 1 FROM tbl_cajad WHERE id=vCaja AND Tipo=CAST(pTip AS BINARY) AND Serie=pSerie AND Documento=pPedido) THEN
      SELECT IFNULL(MAX(sec),0) INTO vSec FROM tbl_cajad WHERE id=vCaja;
      SET @rn := 0;
      INSERT INTO tbl_cajad (id, sec, id_tipmov, Tipo, Serie, Documento, Monto, id_medio, referencia, flag, usuario_creacion)
      SELECT vCaja, vSec + (@rn := @rn + 1), 0, pTip, pSerie, pPedido, t.monto, t.id_tpago,
             CONCAT('PEDIDO ', LPAD(pSerie,3,'0'), '-', LPAD(pPedido,6,'0'), ' (consolidado)'), 'A',
             IFNULL(@app_user, USER())
      FROM (SELECT id_tpago, SUM(Pago) monto FROM tbl_pagosp
            WHERE id_terminal=pSerie AND Id_venta=pPedido AND tipdoc=CAST(pTip AS BINARY) AND id_tpago<>0 GROUP BY id_tpago) t;
    END IF;
  END IF;
  COMMIT;
END$$
DELIMITER ;
