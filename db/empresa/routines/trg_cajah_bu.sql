-- On closing (Estado 0 -> 1) the session stores the cash it should hold (the rule of
-- ArqueoCaja.SqlEfectivoEsperado) and, when a blind count was declared, the difference.
DELIMITER $$
CREATE TRIGGER trg_cajah_bu BEFORE UPDATE ON tbl_cajah FOR EACH ROW
BEGIN
  IF NEW.Estado = 1 AND OLD.Estado = 0 THEN
    SET NEW.EfectivoEsperado = (SELECT IFNULL(SUM(CASE WHEN (d.id_tipmov = 1 AND d.id_medio <> 56) OR d.id_medio = 1
                                                       THEN d.Monto ELSE 0 END), 0)
                                  FROM tbl_cajad d WHERE d.id = NEW.id);
    IF NEW.EfectivoDeclarado IS NOT NULL THEN
      SET NEW.DiferenciaArqueo = NEW.EfectivoDeclarado - NEW.EfectivoEsperado;
    END IF;
  END IF;
END$$
DELIMITER ;
