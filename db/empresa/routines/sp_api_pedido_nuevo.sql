-- Opens an order (PD, estado 1) from a tablet on the series p_terminal, with the series'
-- warehouse and price list, for customer p_cliente / p_nombre and waiter p_vendedor. With an
-- idempotency key already used, the order it opened is returned instead (creado = 0).
DROP PROCEDURE IF EXISTS sp_api_pedido_nuevo;
DELIMITER $$
CREATE PROCEDURE sp_api_pedido_nuevo(IN p_terminal INT, IN p_cliente VARCHAR(20), IN p_nombre VARCHAR(250),
                                     IN p_vendedor VARCHAR(20), IN p_idem VARCHAR(120))
BEGIN
  DECLARE v_venta INT DEFAULT NULL;
  DECLARE v_msg VARCHAR(255);
  IF IFNULL(p_idem, '') <> '' THEN
    SELECT id_venta INTO v_venta FROM tbl_api_idem WHERE clave_idem = p_idem AND id_terminal = p_terminal;
  END IF;
  IF v_venta IS NOT NULL THEN
    SELECT v_venta AS id_venta, 0 AS creado;
  ELSE
    IF NOT EXISTS (SELECT 1 FROM tbl_terminales WHERE id = p_terminal AND tipdoc = 'PD') THEN
      SET v_msg = CONCAT('La serie ', p_terminal, ' no es una serie de pedidos.');
      SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = v_msg;
    END IF;
    SELECT GREATEST(IFNULL(MAX(h.id_venta), 0),
                    IFNULL((SELECT MAX(t.Correlativo) FROM tbl_terminales t WHERE t.id = p_terminal AND t.tipdoc = 'PD'), 0)) + 1
      INTO v_venta FROM tbl_pedidoh h WHERE h.id_terminal = p_terminal;
    INSERT INTO tbl_pedidoh (id_terminal, id_venta, FechaHora, id_cliente, Cliente, id_usuario, id_almacen, Estado, TipDoc,
                             Id_listaprecios, id_vendedor, id_moneda, Id_condPago)
    SELECT p_terminal, v_venta, NOW(), NULLIF(TRIM(IFNULL(p_cliente, '')), ''),
           UPPER(IF(TRIM(IFNULL(p_nombre, '')) = '', 'CLIENTES VARIOS', TRIM(p_nombre))), 'APK', t.id_almacen, 1, 'PD',
           IFNULL(t.ListPrecios, 1), IF(TRIM(IFNULL(p_vendedor, '')) = '', '0', TRIM(p_vendedor)),
           IFNULL((SELECT l.id_Moneda FROM tbl_listapreciosh l WHERE l.id = t.ListPrecios), 1), 1
      FROM tbl_terminales t WHERE t.id = p_terminal AND t.tipdoc = 'PD';
    UPDATE tbl_terminales SET Correlativo = GREATEST(Correlativo, v_venta) WHERE id = p_terminal AND tipdoc = 'PD';
    IF IFNULL(p_idem, '') <> '' THEN
      INSERT INTO tbl_api_idem (clave_idem, id_terminal, id_venta) VALUES (p_idem, p_terminal, v_venta);
    END IF;
    SELECT v_venta AS id_venta, 1 AS creado;
  END IF;
END$$
DELIMITER ;
