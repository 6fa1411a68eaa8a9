-- Left-pads a number with zeros to at least pLargo digits without cutting longer ones (LPAD cuts),
-- as the program's PadLeft does: 5 -> '005', 1234 -> '1234'. Document references use it.
DROP FUNCTION IF EXISTS fn_lpad_min;
DELIMITER $$
CREATE FUNCTION fn_lpad_min(pNumero BIGINT, pLargo INT) RETURNS VARCHAR(20)
DETERMINISTIC
BEGIN
  RETURN IF(CHAR_LENGTH(CAST(pNumero AS CHAR)) >= pLargo, CAST(pNumero AS CHAR), LPAD(pNumero, pLargo, '0'));
END$$
DELIMITER ;
