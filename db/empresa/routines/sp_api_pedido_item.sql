-- Adds a line to an open order from a tablet: the item at the price of the order's price list,
-- with its tax and the waiter's note. An unknown item, one without a price or a closed order
-- stops it (the API then reverts the whole round).
DROP PROCEDURE IF EXISTS sp_api_pedido_item;
DELIMITER $$
CREATE PROCEDURE sp_api_pedido_item(IN p_terminal INT, IN p_venta INT, IN p_articulo VARCHAR(30),
                                    IN p_cantidad DECIMAL(14,3), IN p_nota VARCHAR(300))
BEGIN
  DECLARE v_estado INT DEFAULT NULL;
  DECLARE v_lista INT;
  DECLARE v_tax INT;
  DECLARE v_inv TINYINT;
  DECLARE v_existe INT DEFAULT 0;
  DECLARE v_precio DECIMAL(14,4) DEFAULT NULL;
  DECLARE v_sec INT;
  DECLARE v_msg VARCHAR(255);

  SELECT Estado, Id_listaprecios INTO v_estado, v_lista FROM tbl_pedidoh
   WHERE id_terminal = p_terminal AND id_venta = p_venta FOR UPDATE;
  IF v_estado IS NULL THEN
    SET v_msg = CONCAT('No existe el pedido ', p_terminal, '-', p_venta, '.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  IF v_estado NOT IN (1, 2) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'La cuenta ya no está abierta.';
  END IF;
  SELECT COUNT(*), MAX(id_tax), MAX(Inventariable) INTO v_existe, v_tax, v_inv FROM tbl_articulos WHERE id = p_articulo;
  IF v_existe = 0 THEN
    SET v_msg = CONCAT('No existe el artículo ', p_articulo, '.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  SELECT Precio INTO v_precio FROM tbl_listadepreciosdn WHERE id = v_lista AND Id_Articulo = p_articulo;
  IF IFNULL(v_precio, 0) <= 0 THEN
    SET v_msg = CONCAT('El artículo ', p_articulo, ' no tiene precio en la lista ', v_lista, '.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  SELECT IFNULL(MAX(Secuencia), 0) + 1 INTO v_sec FROM tbl_pedidod WHERE id_terminal = p_terminal AND id_venta = p_venta;
  INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, id_padre, Secu_Padre, id_oferta, Flag, Inventario,
                           id_tax, Cantidad, Pendiente, Precio, PrecioO, lprec, Comentarios, Estado)
  VALUES (p_terminal, p_venta, v_sec, p_articulo, p_articulo, v_sec, 0, 'P', IFNULL(v_inv, 1),
          v_tax, p_cantidad, p_cantidad, v_precio, v_precio, v_lista, NULLIF(TRIM(IFNULL(p_nota, '')), ''), 1);
END$$
DELIMITER ;
