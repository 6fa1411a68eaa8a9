-- A new order opens its document flow (event P, the root of the chain).
DELIMITER $$
DROP TRIGGER IF EXISTS trg_pedidoh_ai$$
CREATE TRIGGER trg_pedidoh_ai AFTER INSERT ON tbl_pedidoh FOR EACH ROW
  INSERT IGNORE INTO tbl_flujodocumentos (Evento, Fecha, TDPedido, SeriePedido, NumeroPedido, TDAnterior, SerieAnterior, NumeroAnterior, TipDoc, SerieDoc, NumeroDoc)
  VALUES ('P', IFNULL(NEW.FechaHora, NOW()), 'PD', NEW.id_terminal, NEW.id_venta, '', 0, 0, 'PD', NEW.id_terminal, NEW.id_venta)$$
DELIMITER ;
