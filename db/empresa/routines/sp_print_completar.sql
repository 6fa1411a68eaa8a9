-- Closes a claimed job: printed (p_ok = 1), or failed with its message; a failed job goes back to the
-- queue until it has been tried 3 times, then it stays in error until someone retries it.
DROP PROCEDURE IF EXISTS sp_print_completar;
DELIMITER $$
CREATE PROCEDURE sp_print_completar(IN p_id INT, IN p_ok TINYINT, IN p_error VARCHAR(1000))
BEGIN
  IF p_ok = 1 THEN
    UPDATE tbl_print_jobs SET estado = 2, impreso = NOW(), ultimo_error = NULL WHERE id = p_id;
  ELSE
    UPDATE tbl_print_jobs
       SET estado = IF(intentos >= 3, 3, 0), ultimo_error = LEFT(NULLIF(p_error, ''), 1000),
           claim_maquina = IF(intentos >= 3, claim_maquina, NULL), claim_fecha = IF(intentos >= 3, claim_fecha, NULL)
     WHERE id = p_id;
  END IF;
END$$
DELIMITER ;
