-- tbl_cajah.Total is the sum of the session's movements (money out is stored negative).
DELIMITER $$
CREATE TRIGGER trg_cajad_ai AFTER INSERT ON tbl_cajad FOR EACH ROW
  UPDATE tbl_cajah SET Total = (SELECT IFNULL(SUM(Monto), 0) FROM tbl_cajad WHERE id = NEW.id) WHERE id = NEW.id$$
CREATE TRIGGER trg_cajad_au AFTER UPDATE ON tbl_cajad FOR EACH ROW
  UPDATE tbl_cajah SET Total = (SELECT IFNULL(SUM(Monto), 0) FROM tbl_cajad WHERE id = NEW.id) WHERE id = NEW.id$$
CREATE TRIGGER trg_cajad_ad AFTER DELETE ON tbl_cajad FOR EACH ROW
  UPDATE tbl_cajah SET Total = (SELECT IFNULL(SUM(Monto), 0) FROM tbl_cajad WHERE id = OLD.id) WHERE id = OLD.id$$
DELIMITER ;
