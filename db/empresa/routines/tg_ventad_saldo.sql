-- Saldo of a sales line is the quantity not yet returned by a credit note: it starts as the
-- quantity and follows it while nothing has been returned.
DELIMITER $$
CREATE TRIGGER tg_ventad_saldo_ins BEFORE INSERT ON tbl_ventad FOR EACH ROW
BEGIN
  IF NEW.Saldo IS NULL THEN SET NEW.Saldo = NEW.Cantidad; END IF;
END $$
CREATE TRIGGER tg_ventad_saldo_upd BEFORE UPDATE ON tbl_ventad FOR EACH ROW
BEGIN
  IF NEW.Cantidad <> OLD.Cantidad AND OLD.Saldo = OLD.Cantidad AND NEW.Saldo = OLD.Saldo THEN SET NEW.Saldo = NEW.Cantidad; END IF;
END $$
DELIMITER ;
