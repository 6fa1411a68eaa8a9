-- Claims the oldest pending job for machine p_maquina (or one left "printing" by a machine that has not
-- finished it in p_seg_huerfano seconds) in a single UPDATE, so two servers never take the same job.
-- Returns the claimed job, or no row when there is nothing to print.
DROP PROCEDURE IF EXISTS sp_print_reclamar;
DELIMITER $$
CREATE PROCEDURE sp_print_reclamar(IN p_maquina VARCHAR(80), IN p_seg_huerfano INT)
BEGIN
  SET @print_claim_id = NULL;
  UPDATE tbl_print_jobs
     SET estado = 1, claim_maquina = p_maquina, claim_fecha = NOW(), intentos = intentos + 1,
         id = (@print_claim_id := id)
   WHERE estado = 0
      OR (estado = 1 AND claim_fecha < NOW() - INTERVAL IFNULL(p_seg_huerfano, 120) SECOND)
   ORDER BY id
   LIMIT 1;
  SELECT id, origen, tipo, id_terminal, id_venta, id_area, impresora, copias, contenido, referencia, id_comanda, intentos
    FROM tbl_print_jobs WHERE id = @print_claim_id;
END$$
DELIMITER ;
