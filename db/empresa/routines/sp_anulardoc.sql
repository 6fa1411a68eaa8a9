-- Voids a sales document locally (Estado 99). pLiberar is kept for the callers that pass it.
-- Returns one row: 'Exito: ...' or 'Error: ...'.
DELIMITER $$
CREATE PROCEDURE sp_anulardoc(INOUT pTipo VARCHAR(2), IN pSerie INT, IN pDocumento INT, IN pLiberar INT)
BEGIN
  DECLARE vEstado INT;
  SELECT Estado INTO vEstado FROM tbl_ventah WHERE TipDoc = pTipo AND id_terminal = pSerie AND id_venta = pDocumento;
  IF vEstado IS NULL THEN
    SELECT CONCAT('Error: no existe el documento ', pTipo, ' ', pSerie, '-', pDocumento) AS resultado;
  ELSEIF vEstado = 99 THEN
    SELECT CONCAT('Error: el documento ', pTipo, ' ', pSerie, '-', pDocumento, ' ya estaba anulado') AS resultado;
  ELSE
    UPDATE tbl_ventah SET Estado = 99 WHERE TipDoc = pTipo AND id_terminal = pSerie AND id_venta = pDocumento;
    SELECT CONCAT('Exito: Se anuló el documento ', pTipo, ' ', pSerie, '-', pDocumento) AS resultado;
  END IF;
END $$
DELIMITER ;
