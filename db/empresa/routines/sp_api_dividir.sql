-- The tablet API's bill split (POST /api/order/split): sp_dividir_pedido, once per idempotency key
-- (a repeated key returns the account the first call made). Returns the new account (nuevo).
DROP PROCEDURE IF EXISTS sp_api_dividir;
DELIMITER $$
CREATE PROCEDURE sp_api_dividir(IN p_terminal INT, IN p_pedido INT, IN p_lineas VARCHAR(2000), IN p_cliente VARCHAR(20),
                                IN p_nombre VARCHAR(250), IN p_usuario VARCHAR(60), IN p_idem VARCHAR(120))
BEGIN
  DECLARE v_nuevo INT DEFAULT NULL;
  IF IFNULL(p_idem, '') <> '' THEN
    SELECT id_venta INTO v_nuevo FROM tbl_api_idem WHERE clave_idem = p_idem AND id_terminal = p_terminal;
  END IF;
  IF v_nuevo IS NULL THEN
    CALL sp_dividir_pedido(p_terminal, p_pedido, p_lineas, p_cliente, p_nombre, p_usuario, v_nuevo);
    IF IFNULL(p_idem, '') <> '' THEN
      INSERT IGNORE INTO tbl_api_idem (clave_idem, id_terminal, id_venta) VALUES (p_idem, p_terminal, v_nuevo);
    END IF;
  END IF;
  SELECT v_nuevo AS nuevo;
END$$
DELIMITER ;
