-- Gives a truck to every listed order without one: the orders of each delivery date and zone go
-- together on one active truck not yet used that date, the smallest whose load capacity (Peso)
-- holds their weight, or the largest free one when none does; the driver is the truck's own.
DROP PROCEDURE IF EXISTS sp_asignar_camiones_por_demanda;
DELIMITER $$
CREATE PROCEDURE sp_asignar_camiones_por_demanda()
BEGIN
  DECLARE vFin INT DEFAULT 0;
  DECLARE vFecha DATE;
  DECLARE vZona INT;
  DECLARE vPeso DECIMAL(14,3);
  DECLARE vCamion INT;
  DECLARE cur CURSOR FOR
    SELECT FechaEntrega, id_Zona, SUM(Peso) FROM tbl_pedidod_packing
     WHERE estado = 1 AND id_Camion IS NULL
     GROUP BY FechaEntrega, id_Zona ORDER BY FechaEntrega, SUM(Peso) DESC;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET vFin = 1;

  OPEN cur;
  ciclo: LOOP
    FETCH cur INTO vFecha, vZona, vPeso;
    IF vFin = 1 THEN LEAVE ciclo; END IF;
    SET vCamion = NULL;
    SELECT m.id INTO vCamion FROM tbl_movilidades m
     WHERE m.Estado = 1 AND m.Peso >= vPeso
       AND NOT EXISTS (SELECT 1 FROM tbl_pedidod_packing p WHERE p.FechaEntrega = vFecha AND p.id_Camion = m.id)
     ORDER BY m.Peso, m.id LIMIT 1;
    IF vCamion IS NULL THEN
      SELECT m.id INTO vCamion FROM tbl_movilidades m
       WHERE m.Estado = 1 AND NOT EXISTS (SELECT 1 FROM tbl_pedidod_packing p WHERE p.FechaEntrega = vFecha AND p.id_Camion = m.id)
       ORDER BY m.Peso DESC, m.id LIMIT 1;
    END IF;
    SET vFin = 0;
    IF vCamion IS NOT NULL THEN
      UPDATE tbl_pedidod_packing p JOIN tbl_movilidades m ON m.id = vCamion
         SET p.id_Camion = vCamion, p.id_chofer = m.id_chofer
       WHERE p.estado = 1 AND p.id_Camion IS NULL AND p.FechaEntrega = vFecha AND p.id_Zona <=> vZona;
    END IF;
  END LOOP;
  CLOSE cur;
END$$
DELIMITER ;
