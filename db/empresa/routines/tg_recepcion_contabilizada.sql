-- Stock follows the reception's state: reaching VERIFICADA enters it (sp_inventario_entrada_recepcion);
-- a VERIFICADA or CONTABILIZADA reception that becomes RECHAZADA takes it back out
-- (sp_inventario_extorno_recepcion). OCEstadosHelper.CancelarOC checks that both exist.
DROP TRIGGER IF EXISTS tg_recepcion_contabilizada;
DELIMITER $$
CREATE TRIGGER tg_recepcion_contabilizada AFTER UPDATE ON tbl_oc_recepciones
FOR EACH ROW
BEGIN
  IF NEW.estado_recepcion = 'VERIFICADA' AND OLD.estado_recepcion NOT IN ('VERIFICADA', 'CONTABILIZADA') THEN
    CALL sp_inventario_entrada_recepcion(NEW.id_recepcion, @v_inventario_recepcion);
  ELSEIF NEW.estado_recepcion = 'RECHAZADA' AND OLD.estado_recepcion IN ('VERIFICADA', 'CONTABILIZADA') THEN
    CALL sp_inventario_extorno_recepcion(NEW.id_recepcion, @v_inventario_recepcion);
  END IF;
END$$
DELIMITER ;
