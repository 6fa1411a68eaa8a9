-- Next number of a series for a note type (07/08): past both the series' counter and the last
-- number used; the counter is moved to it.
DELIMITER $$
CREATE FUNCTION fn_siguiente_nota(pTd VARCHAR(2), pSerie INT) RETURNS INT NOT DETERMINISTIC MODIFIES SQL DATA
BEGIN
  DECLARE vNum INT;
  SET vNum = GREATEST(IFNULL((SELECT Correlativo FROM tbl_terminales WHERE id = pSerie AND tipdoc = pTd), 0),
                      IFNULL((SELECT MAX(id_venta) FROM tbl_ventah WHERE TipDoc = pTd AND id_terminal = pSerie), 0)) + 1;
  UPDATE tbl_terminales SET Correlativo = vNum WHERE id = pSerie AND tipdoc = pTd;
  RETURN vNum;
END $$
DELIMITER ;
