-- Local void and reissue of a credit or debit note (07/08) that SUNAT did not take: the note is put in
-- zero (no void sent to SUNAT) and reissued with the next number of the series, today's date and the
-- same content (sp_anular_local_copia, which also moves its receivable); its other effects move to the
-- new number: the link to the origin document and the goods it re-entered. Notes move no cash.
-- Returns the new number as DocNuevo.
DROP PROCEDURE IF EXISTS sp_anular_local_reemitir_nota;
DELIMITER $$
CREATE PROCEDURE sp_anular_local_reemitir_nota(IN pTipo VARCHAR(2), IN pSerie INT, IN pNumero INT, IN pUsuario VARCHAR(50))
BEGIN
  DECLARE vNum INT;
  DECLARE EXIT HANDLER FOR SQLEXCEPTION BEGIN ROLLBACK; RESIGNAL; END;

  IF pTipo NOT IN ('07', '08') THEN SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Solo se reemiten notas de crédito (07) y de débito (08)'; END IF;
  START TRANSACTION;
  CALL sp_anular_local_copia(pTipo, pSerie, pNumero, pUsuario, vNum);
  UPDATE tbl_ventanc SET docu = vNum WHERE td = pTipo AND serie = pSerie AND docu = pNumero;
  UPDATE tbl_ncfactor SET correlativo = vNum WHERE td = pTipo AND serie = pSerie AND correlativo = pNumero;
  UPDATE tbl_flujodocumentos SET NumeroDoc = vNum WHERE TipDoc = pTipo AND SerieDoc = pSerie AND NumeroDoc = pNumero;
  UPDATE tbl_cuentasxcobrard SET referencia = CONCAT('NC 07 ', pSerie, '-', vNum)
   WHERE pTipo = '07' AND referencia = CONCAT('NC 07 ', pSerie, '-', pNumero);
  UPDATE tbl_inventah SET Referencia1 = CONCAT(pTipo, ' ', fn_lpad_min(pSerie, 3), '-', fn_lpad_min(vNum, 6))
   WHERE Referencia1 = CONCAT(pTipo, ' ', fn_lpad_min(pSerie, 3), '-', fn_lpad_min(pNumero, 6));
  COMMIT;
  SELECT vNum AS DocNuevo;
END$$
DELIMITER ;
