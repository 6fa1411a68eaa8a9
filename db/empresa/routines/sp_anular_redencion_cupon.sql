-- Undoes a coupon's redemption on an order that is being voided: a coupon redeemed on that
-- terminal and order goes back to valid (Estado 0) with nothing used. Returns one row: ok.
DROP PROCEDURE IF EXISTS sp_anular_redencion_cupon;
DELIMITER $$
CREATE PROCEDURE sp_anular_redencion_cupon(IN pId VARCHAR(20), IN pTerminal INT, IN pVenta INT, IN pUsuario VARCHAR(80))
BEGIN
  UPDATE tbl_cuponh
     SET Estado = 0, utilizado = 0, tipdoc = '', id_terminal = 0, id_venta = 0,
         redimido_por = NULL, fecha_redencion = NULL, id_caja_redencion = NULL
   WHERE id_cupon = pId AND Estado = 1 AND id_terminal = pTerminal AND id_venta = pVenta;
  SELECT IF(ROW_COUNT() > 0, 1, 0) AS ok;
END$$
DELIMITER ;
