-- Puts a ticket in the print queue and returns its id (id_job). A job with the same idempotency key
-- (p_idem) is not queued twice: the id of the one already there is returned.
DROP PROCEDURE IF EXISTS sp_print_encolar;
DELIMITER $$
CREATE PROCEDURE sp_print_encolar(IN p_origen VARCHAR(20), IN p_tipo VARCHAR(20), IN p_terminal INT, IN p_venta INT,
                                  IN p_area INT, IN p_impresora VARCHAR(200), IN p_copias INT, IN p_contenido MEDIUMTEXT,
                                  IN p_referencia VARCHAR(250), IN p_idem VARCHAR(120))
BEGIN
  DECLARE v_id INT DEFAULT NULL;
  IF IFNULL(p_idem, '') <> '' THEN
    SELECT id INTO v_id FROM tbl_print_jobs WHERE clave_idem = p_idem LIMIT 1;
  END IF;
  IF v_id IS NULL THEN
    INSERT INTO tbl_print_jobs (origen, tipo, id_terminal, id_venta, id_area, impresora, copias, contenido, referencia, clave_idem)
    VALUES (p_origen, UPPER(p_tipo), IFNULL(p_terminal, 0), IFNULL(p_venta, 0), p_area, NULLIF(p_impresora, ''),
            GREATEST(IFNULL(p_copias, 1), 1), p_contenido, p_referencia, NULLIF(p_idem, ''));
    SET v_id = LAST_INSERT_ID();
  END IF;
  SELECT v_id AS id_job;
END$$
DELIMITER ;
