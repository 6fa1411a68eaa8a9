-- Opens the import costing sheet of a purchase entry voucher: a new sheet (next id) with the
-- dollar rate of the voucher's date, one line per voucher line at its cost in dollars, and the
-- sheet's id kept in the voucher's VouDestino. Returns the id (the existing one if it had it).
DROP PROCEDURE IF EXISTS sp_impoLista;
DELIMITER $$
CREATE PROCEDURE sp_impoLista(IN p_alm VARCHAR(10), IN p_clase VARCHAR(10), IN p_voucher VARCHAR(10))
BEGIN
  DECLARE v_id INT DEFAULT 0;
  DECLARE v_tc DECIMAL(10,4) DEFAULT 1;
  DECLARE v_fecha DATE;

  SELECT IFNULL(VouDestino, 0), DATE(FechaHora) INTO v_id, v_fecha FROM tbl_inventah
   WHERE id_almacen = p_alm AND ClaseMov = p_clase AND Voucher = p_voucher;
  IF IFNULL(v_id, 0) = 0 THEN
    SET v_tc = IFNULL((SELECT Venta FROM tbl_tc WHERE id_moneda = 2 AND Fecha <= IFNULL(v_fecha, CURDATE())
                        ORDER BY Fecha DESC LIMIT 1), 1);
    SELECT IFNULL(MAX(id), 0) + 1 INTO v_id FROM tbl_impoitemsh;
    INSERT INTO tbl_impoitemsh (id, id_pais, Tc, id_almacen, ClaseMov, Voucher) VALUES (v_id, 604, v_tc, p_alm, p_clase, p_voucher);
    INSERT INTO tbl_impoitemsd (id, Sec, id_articulo, Cantidad, FOB_ME, TOT_ME, Costo)
    SELECT v_id, d.Secuencia, d.id_articulo, d.Cantidad, d.CostoCompra / v_tc, d.Cantidad * d.CostoCompra / v_tc, d.CostoCompra
      FROM tbl_inventad d WHERE d.id_almacen = p_alm AND d.ClaseMov = p_clase AND d.Voucher = p_voucher;
    UPDATE tbl_inventah SET VouDestino = v_id WHERE id_almacen = p_alm AND ClaseMov = p_clase AND Voucher = p_voucher;
  END IF;
  SELECT v_id AS id;
END$$
DELIMITER ;
