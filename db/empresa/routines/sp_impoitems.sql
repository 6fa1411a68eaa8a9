-- Costs an import: the expenses marked Gasto (in soles, Monto x Tc) are spread over the items in
-- proportion to their FOB value; each item's landed cost in soles becomes the cost of its line in
-- the entry voucher (so the stock's average cost follows). Inc expenses are the customs taxes
-- (Sunat). Returns a message.
DROP PROCEDURE IF EXISTS sp_impoitems;
DELIMITER $$
CREATE PROCEDURE sp_impoitems(IN p_id VARCHAR(10))
BEGIN
  DECLARE v_tc DECIMAL(10,4) DEFAULT 1;
  DECLARE v_fob DECIMAL(24,10) DEFAULT 0;
  DECLARE v_gas_mn DECIMAL(18,4) DEFAULT 0;
  DECLARE v_gas_me DECIMAL(18,4) DEFAULT 0;
  DECLARE v_sunat DECIMAL(18,4) DEFAULT 0;

  SELECT IFNULL(NULLIF(Tc, 0), 1) INTO v_tc FROM tbl_impoitemsh WHERE id = p_id;
  UPDATE tbl_impoitemsd SET TOT_ME = Cantidad * FOB_ME WHERE id = p_id;
  SELECT IFNULL(SUM(TOT_ME), 0) INTO v_fob FROM tbl_impoitemsd WHERE id = p_id;
  SELECT IFNULL(SUM(Monto * Tc), 0), IFNULL(SUM(Monto * Tc), 0) / v_tc INTO v_gas_mn, v_gas_me
    FROM tbl_impoitemsg WHERE id = p_id AND Gasto = 1;
  SELECT IFNULL(SUM(Monto * Tc), 0) INTO v_sunat FROM tbl_impoitemsg WHERE id = p_id AND Inc = 1;

  UPDATE tbl_impoitemsd
     SET Factor = IF(v_fob > 0, TOT_ME / v_fob, 0),
         Reparto = IF(v_fob > 0, TOT_ME / v_fob, 0) * v_gas_mn,
         COSTO_N = TOT_ME * v_tc + IF(v_fob > 0, TOT_ME / v_fob, 0) * v_gas_mn,
         Costo = IF(Cantidad > 0, (TOT_ME * v_tc + IF(v_fob > 0, TOT_ME / v_fob, 0) * v_gas_mn) / Cantidad, 0)
   WHERE id = p_id;
  UPDATE tbl_impoitemsh
     SET FOB_ME = v_fob, Gas_ME = v_gas_me, Gas_MN = v_gas_mn, Costo = v_fob * v_tc + v_gas_mn, Sunat = v_sunat
   WHERE id = p_id;
  UPDATE tbl_inventad d
    JOIN tbl_impoitemsh h ON h.id = p_id AND d.id_almacen = h.id_almacen AND d.ClaseMov = h.ClaseMov AND d.Voucher = h.Voucher
    JOIN tbl_impoitemsd i ON i.id = h.id AND i.Sec = d.Secuencia
     SET d.CostoCompra = i.Costo
   WHERE i.Costo > 0;
  SELECT CONCAT('Importación ', p_id, ' costeada: FOB $ ', FORMAT(v_fob, 2), ', gastos S/ ', FORMAT(v_gas_mn, 2),
                ', costo total S/ ', FORMAT(v_fob * v_tc + v_gas_mn, 2), '.') AS Mensaje;
END$$
DELIMITER ;
