-- Takes the goods of a dispatch guide out of its warehouse: one 'Salida' voucher (movement 10,
-- exit by dispatch guide) with the guide's lines and Referencia1 '09 SSS-NNNNNN'. Returns the
-- voucher number; a guide already taken out returns its voucher without moving stock again. A
-- guide issued from an order is refused: its goods leave with the order (sp_inventario_salida_pedido).
DROP PROCEDURE IF EXISTS sp_guiatoentrega;
DELIMITER $$
CREATE PROCEDURE sp_guiatoentrega(IN pSerie INT, IN pGuia INT)
BEGIN
  DECLARE vRef VARCHAR(30);
  DECLARE vAlm INT DEFAULT NULL;
  DECLARE vVou INT DEFAULT NULL;
  DECLARE vComent VARCHAR(500) DEFAULT '';
  DECLARE EXIT HANDLER FOR SQLEXCEPTION BEGIN ROLLBACK; RESIGNAL; END;

  SET vRef = CONCAT('09 ', fn_lpad_min(pSerie, 3), '-', fn_lpad_min(pGuia, 6));
  SELECT id_almacen, IFNULL(Comentarios, '') INTO vAlm, vComent FROM tbl_guiash WHERE id_terminal = pSerie AND id_venta = pGuia AND Estado <> 99;
  IF vAlm IS NULL THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'La guía no existe, está anulada o no tiene almacén';
  ELSEIF vComent LIKE 'Pedido:%' THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'La guía de un pedido sale de almacén con su pedido';
  END IF;
  START TRANSACTION;
  SELECT Voucher INTO vVou FROM tbl_inventah WHERE ClaseMov = 'Salida' AND Referencia1 = vRef LIMIT 1;
  IF vVou IS NULL THEN
    UPDATE tbl_almacenes SET Salidas = Salidas + 1 WHERE id = vAlm;
    SELECT Salidas INTO vVou FROM tbl_almacenes WHERE id = vAlm;
    INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Socio, Estado, Usuario, Comentarios)
    SELECT vAlm, 'Salida', vVou, 10, NOW(), vRef, g.Cliente, 1, LEFT(CURRENT_USER(), 50), CONCAT('SALIDA POR GUIA ', vRef)
      FROM tbl_guiash g WHERE g.id_terminal = pSerie AND g.id_venta = pGuia;
    INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, Costo, Total, id_moneda, estado)
    SELECT vAlm, 'Salida', 10, vVou, d.Secuencia, d.id_articulo, d.Cantidad, 0, 0, 0, 1, 1
      FROM tbl_guiasd d
      JOIN tbl_articulos a ON a.id = d.id_articulo AND a.Inventariable = 1
     WHERE d.id_terminal = pSerie AND d.id_venta = pGuia AND d.Cantidad > 0;
  END IF;
  COMMIT;
  SELECT vVou AS Voucher;
END$$
DELIMITER ;
