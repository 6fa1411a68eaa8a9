-- 1 when an order type (tbl_tipcomp, facturacion 2) defers its stock exit to the dispatch guide
-- (guia_modo 'DIFE'), else 0.
DROP FUNCTION IF EXISTS fn_tipo_pedido_es_diferida;
DELIMITER $$
CREATE FUNCTION fn_tipo_pedido_es_diferida(pTipDoc VARCHAR(2)) RETURNS INT
READS SQL DATA
BEGIN
  RETURN IF(EXISTS (SELECT 1 FROM tbl_tipcomp WHERE id = pTipDoc AND facturacion = 2 AND guia_modo = 'DIFE'), 1, 0);
END$$
DELIMITER ;
