-- Removes a line from an order from a tablet, as the point of sale does: the line (if it is still
-- removable: estado 0, 1 or 4) with the components and bonus lines that hang from it and its
-- modifiers. The removed lines also leave the kitchen orders (comandas) they were sent in, and a
-- comanda left with no line is annulled (ANULADA), so the kitchen monitor no longer shows them.
-- Returns how many lines of the kind asked were removed (borrado: 0 or 1).
DROP PROCEDURE IF EXISTS sp_api_void_item;
DELIMITER $$
CREATE PROCEDURE sp_api_void_item(IN p_terminal INT, IN p_venta INT, IN p_sec INT, IN p_usuario VARCHAR(60))
BEGIN
  DECLARE v_borrado INT DEFAULT 0;
  DELETE FROM tbl_pedidod
   WHERE id_terminal = p_terminal AND id_venta = p_venta AND Secuencia = p_sec AND Flag <> 'S' AND Estado IN (0, 1, 4);
  SET v_borrado = ROW_COUNT();
  IF v_borrado > 0 THEN
    DELETE ci FROM tbl_comanda_items ci JOIN tbl_comandas c ON c.id = ci.id_comanda
     WHERE c.id_terminal = p_terminal AND c.id_venta = p_venta
       AND (ci.secuencia = p_sec OR ci.secuencia IN (SELECT d.Secuencia FROM tbl_pedidod d
             WHERE d.id_terminal = p_terminal AND d.id_venta = p_venta AND d.Secu_Padre = p_sec));
    UPDATE tbl_comandas c SET c.estado = 'ANULADA', c.actualizada_en = NOW(), c.actualizada_por = p_usuario
     WHERE c.id_terminal = p_terminal AND c.id_venta = p_venta AND c.estado <> 'ANULADA'
       AND NOT EXISTS (SELECT 1 FROM tbl_comanda_items ci WHERE ci.id_comanda = c.id);
    DELETE FROM tbl_pedidod WHERE id_terminal = p_terminal AND id_venta = p_venta AND Secu_Padre = p_sec AND Secuencia <> p_sec;
    DELETE FROM tbl_pedidod_modificadores WHERE id_terminal = p_terminal AND id_venta = p_venta AND secuencia = p_sec;
  END IF;
  SELECT v_borrado AS borrado;
END$$
DELIMITER ;
