-- Voids a dispatch guide (Estado 99) and answers with one message row. Goods it took out of stock
-- come back with an 'Ingreso' voucher (movement 40, return) under the same reference, and an order
-- it was issued from goes back to registered (Estado 3, no reservation) so it can be guided again.
DROP PROCEDURE IF EXISTS sp_anulaguia;
DELIMITER $$
CREATE PROCEDURE sp_anulaguia(IN pSerie VARCHAR(10), IN pGuia VARCHAR(10))
proc: BEGIN
  DECLARE vEstado INT DEFAULT NULL;
  DECLARE vAlm INT;
  DECLARE vComent VARCHAR(500);
  DECLARE vRef VARCHAR(30);
  DECLARE vSal INT DEFAULT NULL;
  DECLARE vVou INT;
  DECLARE EXIT HANDLER FOR SQLEXCEPTION BEGIN ROLLBACK; RESIGNAL; END;

  SELECT Estado, id_almacen, IFNULL(Comentarios, '') INTO vEstado, vAlm, vComent
    FROM tbl_guiash WHERE id_terminal = pSerie AND id_venta = pGuia;
  IF vEstado IS NULL THEN
    SELECT CONCAT('La guía ', pSerie, '-', pGuia, ' no existe') AS Mensaje;
    LEAVE proc;
  ELSEIF vEstado = 99 THEN
    SELECT CONCAT('La guía ', pSerie, '-', pGuia, ' ya estaba anulada') AS Mensaje;
    LEAVE proc;
  END IF;

  SET vRef = CONCAT('09 ', fn_lpad_min(pSerie, 3), '-', fn_lpad_min(pGuia, 6));
  START TRANSACTION;
  UPDATE tbl_guiash SET Estado = 99, Compromisos = 'Anulado' WHERE id_terminal = pSerie AND id_venta = pGuia;
  SELECT Voucher INTO vSal FROM tbl_inventah WHERE id_almacen = vAlm AND ClaseMov = 'Salida' AND Referencia1 = vRef LIMIT 1;
  IF vSal IS NOT NULL AND NOT EXISTS (SELECT 1 FROM tbl_inventah WHERE ClaseMov = 'Ingreso' AND Referencia1 = vRef) THEN
    UPDATE tbl_almacenes SET Entradas = Entradas + 1 WHERE id = vAlm;
    SELECT Entradas INTO vVou FROM tbl_almacenes WHERE id = vAlm;
    INSERT INTO tbl_inventah (id_almacen, ClaseMov, Voucher, id_tipmov, FechaHora, Referencia1, Referencia2, Estado, Usuario, Comentarios)
    VALUES (vAlm, 'Ingreso', vVou, 40, NOW(), vRef, CONCAT('Salida ', vSal), 1, LEFT(CURRENT_USER(), 50), CONCAT('ANULACION DE GUIA ', vRef));
    INSERT INTO tbl_inventad (id_almacen, ClaseMov, id_tipmov, Voucher, Secuencia, id_articulo, Cantidad, CostoCompra, Costo, Total, id_moneda, estado)
    SELECT vAlm, 'Ingreso', 40, vVou, d.Secuencia, d.id_articulo, d.Cantidad, d.Costo, d.Costo, d.Total, d.id_moneda, 1
      FROM tbl_inventad d WHERE d.id_almacen = vAlm AND d.ClaseMov = 'Salida' AND d.Voucher = vSal;
  END IF;
  IF vComent LIKE 'Pedido:%' THEN
    UPDATE tbl_pedidoh SET Estado = 3, Compromisos = 'Sin Reserva'
     WHERE CONCAT('Pedido:', fn_lpad_min(id_terminal, 3), '-', fn_lpad_min(id_venta, 6)) = vComent AND Estado = 4;
  END IF;
  COMMIT;
  SELECT CONCAT('Guía ', pSerie, '-', pGuia, ' anulada') AS Mensaje;
END$$
DELIMITER ;
