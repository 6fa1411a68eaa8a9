-- Redeems a coupon on an order: it must exist, be valid (Estado 0) and not expired, and the
-- consumption must be above 0. The amount applied is the coupon's value up to the consumption;
-- the coupon becomes redeemed (Estado 1) on that order. Returns one row: ok, motivo, valor,
-- origen, aplicado.
DROP PROCEDURE IF EXISTS sp_redimir_cupon;
DELIMITER $$
CREATE PROCEDURE sp_redimir_cupon(IN pId VARCHAR(20), IN pTipdoc CHAR(2), IN pTerminal INT, IN pVenta INT,
                                  IN pConsumo DECIMAL(18,2), IN pCaja INT, IN pUsuario VARCHAR(80))
BEGIN
  DECLARE vEstado INT DEFAULT NULL;
  DECLARE vLimite DECIMAL(18,2) DEFAULT 0;
  DECLARE vVenc DATE DEFAULT NULL;
  DECLARE vOrigen VARCHAR(15) DEFAULT '';
  DECLARE vAplica DECIMAL(18,2) DEFAULT 0;
  START TRANSACTION;
  SELECT Estado, Limite, Vencimiento, Origen INTO vEstado, vLimite, vVenc, vOrigen
    FROM tbl_cuponh WHERE id_cupon = pId FOR UPDATE;
  IF vEstado IS NULL THEN
    ROLLBACK;
    SELECT 0 AS ok, 'El cupón no existe.' AS motivo, 0 AS valor, '' AS origen, 0 AS aplicado;
  ELSEIF vEstado = 1 THEN
    ROLLBACK;
    SELECT 0 AS ok, 'El cupón ya fue redimido.' AS motivo, vLimite AS valor, vOrigen AS origen, 0 AS aplicado;
  ELSEIF vEstado = 2 THEN
    ROLLBACK;
    SELECT 0 AS ok, 'El cupón está anulado.' AS motivo, vLimite AS valor, vOrigen AS origen, 0 AS aplicado;
  ELSEIF vVenc IS NOT NULL AND vVenc < CURDATE() THEN
    ROLLBACK;
    SELECT 0 AS ok, 'El cupón está vencido.' AS motivo, vLimite AS valor, vOrigen AS origen, 0 AS aplicado;
  ELSEIF IFNULL(pConsumo, 0) <= 0 THEN
    ROLLBACK;
    SELECT 0 AS ok, 'No hay consumo al que aplicar el cupón.' AS motivo, vLimite AS valor, vOrigen AS origen, 0 AS aplicado;
  ELSE
    SET vAplica = LEAST(vLimite, pConsumo);
    UPDATE tbl_cuponh
       SET Estado = 1, utilizado = vAplica, tipdoc = IFNULL(pTipdoc, ''), id_terminal = pTerminal, id_venta = pVenta,
           redimido_por = pUsuario, fecha_redencion = NOW(), id_caja_redencion = pCaja
     WHERE id_cupon = pId;
    COMMIT;
    SELECT 1 AS ok, 'Cupón redimido.' AS motivo, vLimite AS valor, vOrigen AS origen, vAplica AS aplicado;
  END IF;
END$$
DELIMITER ;
