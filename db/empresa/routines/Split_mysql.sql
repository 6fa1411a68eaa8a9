-- pos-th part (1-based) of str split by delim; '' past the last part.
DELIMITER $$
CREATE FUNCTION Split_mysql(str TEXT, delim VARCHAR(12), pos INT) RETURNS TEXT DETERMINISTIC
BEGIN
  IF pos > (CHAR_LENGTH(str) - CHAR_LENGTH(REPLACE(str, delim, ''))) / CHAR_LENGTH(delim) + 1 THEN
    RETURN '';
  END IF;
  RETURN SUBSTRING_INDEX(SUBSTRING_INDEX(str, delim, pos), delim, -1);
END $$
DELIMITER ;
