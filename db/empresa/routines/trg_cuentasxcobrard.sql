-- Every collection line added, changed or removed updates its receivable's Abono and Saldo.
DELIMITER $$
CREATE TRIGGER trg_cxcd_ai AFTER INSERT ON tbl_cuentasxcobrard FOR EACH ROW
  CALL sp_cxc_recalcular(NEW.id_terminal, NEW.id_venta, NEW.tipdoc)$$
CREATE TRIGGER trg_cxcd_au AFTER UPDATE ON tbl_cuentasxcobrard FOR EACH ROW
BEGIN
  CALL sp_cxc_recalcular(NEW.id_terminal, NEW.id_venta, NEW.tipdoc);
  CALL sp_cxc_recalcular(OLD.id_terminal, OLD.id_venta, OLD.tipdoc);
END$$
CREATE TRIGGER trg_cxcd_ad AFTER DELETE ON tbl_cuentasxcobrard FOR EACH ROW
  CALL sp_cxc_recalcular(OLD.id_terminal, OLD.id_venta, OLD.tipdoc)$$
DELIMITER ;
