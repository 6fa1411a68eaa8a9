-- Voids a sales document locally (Estado 99) and takes it out of receivables, with the compensations
-- it was part of (a credit note applied to its document: sp_ncreditoabona). Liberar is kept for the
-- callers that pass it.
-- Returns one row: 'Exito: ...' or 'Error: ...'.
DELIMITER $$
CREATE PROCEDURE sp_anulardoc(IN Tipo VARCHAR(2), IN Serie INT, IN Documento INT, IN Liberar INT)
BEGIN
  DECLARE vEstado INT;
  SELECT Estado INTO vEstado FROM tbl_ventah WHERE TipDoc = Tipo AND id_terminal = Serie AND id_venta = Documento;
  IF vEstado IS NULL THEN
    SELECT CONCAT('Error: no existe el documento ', Tipo, ' ', Serie, '-', Documento) AS resultado;
  ELSEIF vEstado = 99 THEN
    SELECT CONCAT('Error: el documento ', Tipo, ' ', Serie, '-', Documento, ' ya estaba anulado') AS resultado;
  ELSE
    UPDATE tbl_ventah SET Estado = 99 WHERE TipDoc = Tipo AND id_terminal = Serie AND id_venta = Documento;
    DELETE d FROM tbl_cuentasxcobrard d JOIN tbl_cuentasxcobrard x ON x.voucher = d.voucher
     WHERE x.tipdoc = Tipo AND x.id_terminal = Serie AND x.id_venta = Documento
       AND x.tippag = (SELECT id FROM tbl_metodospago WHERE nombre = 'COMPENSACION');
    DELETE FROM tbl_cuentasxcobrarh WHERE tipdoc = Tipo AND id_terminal = Serie AND id_venta = Documento;
    SELECT CONCAT('Exito: Se anuló el documento ', Tipo, ' ', Serie, '-', Documento) AS resultado;
  END IF;
END $$
DELIMITER ;
