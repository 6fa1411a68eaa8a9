-- Reserves ('C') or releases ('L') the stock of a document (pTipo 'PD' = order). Reserving takes
-- every inventoried line of the order from its warehouse into tbl_compromisostock and fails, with
-- nothing reserved, when an item lacks available stock; the order is marked 'Reservado' and its
-- lines keep the reserved quantity (Compromiso). Releasing drops the reservation ('Sin Reserva').
-- tbl_stock follows through the triggers on tbl_compromisostock (trg_compromisostock_*).
DROP PROCEDURE IF EXISTS Sp_CompStock;
DELIMITER $$
CREATE PROCEDURE Sp_CompStock(IN pSerie INT, IN pPedido INT, IN pForma VARCHAR(1), IN pTipo VARCHAR(2))
BEGIN
  DECLARE vAlm INT;
  DECLARE vFalta VARCHAR(300) DEFAULT NULL;
  DECLARE EXIT HANDLER FOR SQLEXCEPTION BEGIN ROLLBACK; RESIGNAL; END;

  SELECT id_almacen INTO vAlm FROM tbl_pedidoh WHERE id_terminal = pSerie AND id_venta = pPedido;
  START TRANSACTION;
  DELETE FROM tbl_compromisostock WHERE id_terminal = pSerie AND id_correlativo = pPedido AND tipdoc = pTipo;
  IF pForma = 'C' THEN
    SELECT GROUP_CONCAT(x.id_articulo ORDER BY x.id_articulo SEPARATOR ', ') INTO vFalta
      FROM (SELECT d.id_articulo, SUM(d.Cantidad) AS cant FROM tbl_pedidod d
             WHERE d.id_terminal = pSerie AND d.id_venta = pPedido AND d.Inventario = 1 AND d.Estado <> 99
             GROUP BY d.id_articulo) x
      LEFT JOIN tbl_stock s ON s.id_almacen = vAlm AND s.id_articulo = x.id_articulo
     WHERE IFNULL(s.Stock_Dispo, 0) < x.cant;
    IF vFalta IS NOT NULL THEN
      SET vFalta = LEFT(CONCAT('Stock insuficiente para reservar: ', vFalta), 128);
      SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = vFalta;
    END IF;
    INSERT INTO tbl_compromisostock (id_terminal, id_correlativo, tipdoc, id_almacen, id_articulo, item, Cantidad)
    SELECT pSerie, pPedido, pTipo, vAlm, d.id_articulo, MIN(d.Secuencia), SUM(d.Cantidad)
      FROM tbl_pedidod d
     WHERE d.id_terminal = pSerie AND d.id_venta = pPedido AND d.Inventario = 1 AND d.Estado <> 99
     GROUP BY d.id_articulo;
    UPDATE tbl_pedidod SET Compromiso = IF(Inventario = 1, Cantidad, 0) WHERE id_terminal = pSerie AND id_venta = pPedido;
    UPDATE tbl_pedidoh SET Compromisos = 'Reservado' WHERE id_terminal = pSerie AND id_venta = pPedido;
  ELSE
    UPDATE tbl_pedidod SET Compromiso = 0 WHERE id_terminal = pSerie AND id_venta = pPedido;
    UPDATE tbl_pedidoh SET Compromisos = 'Sin Reserva' WHERE id_terminal = pSerie AND id_venta = pPedido;
  END IF;
  COMMIT;
END$$
DELIMITER ;
