-- Splits an open account: the lines listed in p_lineas ("sec:qty,sec:qty"; a bare "sec" takes the
-- whole line) go to a NEW order of the same series, for p_cliente / p_nombre (blank = the same
-- customer). A line taken in part stays with the rest; its components and bonus lines follow in
-- proportion, and so do its modifiers. The new account sits on the same tables (tbl_pedidomesa,
-- tbl_particiones). Nothing changes unless every listed line is valid. Returns the new number.
DROP PROCEDURE IF EXISTS sp_dividir_pedido;
DELIMITER $$
CREATE PROCEDURE sp_dividir_pedido(IN p_terminal INT, IN p_pedido INT, IN p_lineas VARCHAR(2000),
                                   IN p_cliente VARCHAR(20), IN p_nombre VARCHAR(250), IN p_usuario VARCHAR(60),
                                   OUT p_nuevo INT)
BEGIN
  DECLARE v_estado INT DEFAULT NULL;
  DECLARE v_resto VARCHAR(2010);
  DECLARE v_par VARCHAR(60);
  DECLARE v_sec INT;
  DECLARE v_cant DECIMAL(14,3);
  DECLARE v_tiene DECIMAL(14,3);
  DECLARE v_ratio DECIMAL(20,10);
  DECLARE v_nuevo INT;
  DECLARE v_sn INT;
  DECLARE v_paso INT DEFAULT 1;
  DECLARE v_n INT DEFAULT 0;
  DECLARE v_msg VARCHAR(255);
  DECLARE EXIT HANDLER FOR SQLEXCEPTION
  BEGIN
    ROLLBACK;
    RESIGNAL;
  END;

  SET p_nuevo = 0;
  START TRANSACTION;
  SELECT Estado INTO v_estado FROM tbl_pedidoh WHERE id_terminal = p_terminal AND id_venta = p_pedido FOR UPDATE;
  IF v_estado IS NULL THEN
    SET v_msg = CONCAT('No existe el pedido ', p_terminal, '-', p_pedido, '.');
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
  END IF;
  IF v_estado NOT IN (0, 1, 2) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'La cuenta ya no está abierta; no se puede dividir.';
  END IF;
  IF TRIM(IFNULL(p_lineas, '')) = '' THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'No se eligió ninguna línea para la cuenta nueva.';
  END IF;

  -- Pass 1 checks every line; pass 2 moves them.
  WHILE v_paso <= 2 DO
    IF v_paso = 2 THEN
      SELECT GREATEST(IFNULL(MAX(h.id_venta), 0),
                      IFNULL((SELECT MAX(t.Correlativo) FROM tbl_terminales t WHERE t.id = p_terminal AND t.tipdoc = 'PD'), 0)) + 1
        INTO v_nuevo FROM tbl_pedidoh h WHERE h.id_terminal = p_terminal;
      INSERT INTO tbl_pedidoh (id_terminal, id_venta, FechaHora, id_cliente, Cliente, id_usuario, id_almacen, Estado, TipDoc,
                               Id_listaprecios, id_vendedor, diferido, FechaDespacho, id_moneda, Id_condPago)
      SELECT id_terminal, v_nuevo, NOW(), IF(TRIM(IFNULL(p_cliente, '')) <> '', TRIM(p_cliente), id_cliente),
             IF(TRIM(IFNULL(p_nombre, '')) <> '', UPPER(TRIM(p_nombre)), Cliente),
             IF(TRIM(IFNULL(p_usuario, '')) <> '', TRIM(p_usuario), id_usuario), id_almacen, Estado, TipDoc,
             Id_listaprecios, id_vendedor, diferido, FechaDespacho, id_moneda, Id_condPago
        FROM tbl_pedidoh WHERE id_terminal = p_terminal AND id_venta = p_pedido;
      UPDATE tbl_terminales SET Correlativo = GREATEST(Correlativo, v_nuevo) WHERE id = p_terminal AND tipdoc = 'PD';
      INSERT INTO tbl_pedidomesa (id_terminal, id_venta, id_mesa, Estado)
      SELECT id_terminal, v_nuevo, id_mesa, 1 FROM tbl_pedidomesa
       WHERE id_terminal = p_terminal AND id_venta = p_pedido AND Estado = 1;
      INSERT INTO tbl_particiones (id_mesa, id_terminal, id_venta, estado)
      SELECT id_mesa, id_terminal, v_nuevo, 1 FROM tbl_particiones
       WHERE id_terminal = p_terminal AND id_venta = p_pedido AND estado = 1;
    END IF;
    SET v_resto = CONCAT(p_lineas, ',');
    WHILE LOCATE(',', v_resto) > 0 DO
      SET v_par = TRIM(SUBSTRING_INDEX(v_resto, ',', 1));
      SET v_resto = SUBSTRING(v_resto, LOCATE(',', v_resto) + 1);
      IF v_par <> '' THEN
        SET v_sec = CAST(TRIM(SUBSTRING_INDEX(v_par, ':', 1)) AS SIGNED);
        SET v_tiene = NULL;
        SELECT Cantidad INTO v_tiene FROM tbl_pedidod
         WHERE id_terminal = p_terminal AND id_venta = p_pedido AND Secuencia = v_sec AND Flag <> 'S' AND Estado <> 99;
        IF v_tiene IS NULL THEN
          SET v_msg = CONCAT('La línea ', v_sec, ' no está en la cuenta.');
          SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
        END IF;
        SET v_cant = IF(LOCATE(':', v_par) > 0, CAST(TRIM(SUBSTRING_INDEX(v_par, ':', -1)) AS DECIMAL(14,3)), v_tiene);
        IF v_cant <= 0 OR v_cant > v_tiene THEN
          SET v_msg = CONCAT('La línea ', v_sec, ' tiene ', v_tiene + 0, ': no se pueden llevar ', v_cant + 0, '.');
          SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
        END IF;
        IF v_paso = 2 THEN
          SET v_ratio = v_cant / v_tiene;
          SELECT IFNULL(MAX(Secuencia), 0) + 1 INTO v_sn FROM tbl_pedidod WHERE id_terminal = p_terminal AND id_venta = v_nuevo;
          INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, id_padre, Secu_Padre, id_oferta, Flag, Inventario,
                                   id_tax, Cantidad, Pendiente, Precio, PrecioO, lprec, Porc_Descuento, Comentarios, Estado)
          SELECT id_terminal, v_nuevo, v_sn, id_articulo, id_padre, v_sn, id_oferta, Flag, Inventario,
                 id_tax, v_cant, v_cant, Precio, PrecioO, lprec, Porc_Descuento, Comentarios, Estado
            FROM tbl_pedidod WHERE id_terminal = p_terminal AND id_venta = p_pedido AND Secuencia = v_sec;
          INSERT INTO tbl_pedidod (id_terminal, id_venta, Secuencia, id_articulo, id_padre, Secu_Padre, id_oferta, Flag, Inventario,
                                   id_tax, Cantidad, Pendiente, Precio, PrecioO, lprec, Porc_Descuento, Comentarios, Estado)
          SELECT id_terminal, v_nuevo, v_sn + ROW_NUMBER() OVER (ORDER BY Secuencia), id_articulo, id_padre, v_sn, id_oferta, Flag,
                 Inventario, id_tax, ROUND(Cantidad * v_ratio, 3), ROUND(Cantidad * v_ratio, 3), Precio, PrecioO, lprec,
                 Porc_Descuento, Comentarios, Estado
            FROM tbl_pedidod
           WHERE id_terminal = p_terminal AND id_venta = p_pedido AND Secu_Padre = v_sec AND Secuencia <> v_sec;
          INSERT INTO tbl_pedidod_modificadores (id_terminal, id_venta, secuencia, id_opcion, nombre, precio_extra)
          SELECT id_terminal, v_nuevo, v_sn, id_opcion, nombre, precio_extra FROM tbl_pedidod_modificadores
           WHERE id_terminal = p_terminal AND id_venta = p_pedido AND secuencia = v_sec;
          UPDATE tbl_pedidod
             SET Cantidad = Cantidad - IF(Secuencia = v_sec, v_cant, ROUND(Cantidad * v_ratio, 3)),
                 Pendiente = GREATEST(Pendiente - IF(Secuencia = v_sec, v_cant, ROUND(Pendiente * v_ratio, 3)), 0)
           WHERE id_terminal = p_terminal AND id_venta = p_pedido AND (Secuencia = v_sec OR Secu_Padre = v_sec);
          IF v_cant = v_tiene THEN
            DELETE FROM tbl_pedidod_modificadores WHERE id_terminal = p_terminal AND id_venta = p_pedido AND secuencia = v_sec;
          END IF;
          DELETE FROM tbl_pedidod
           WHERE id_terminal = p_terminal AND id_venta = p_pedido AND (Secuencia = v_sec OR Secu_Padre = v_sec) AND Cantidad <= 0;
          SET v_n = v_n + 1;
        END IF;
      END IF;
    END WHILE;
    SET v_paso = v_paso + 1;
  END WHILE;
  COMMIT;
  SET p_nuevo = v_nuevo;
END$$
DELIMITER ;
