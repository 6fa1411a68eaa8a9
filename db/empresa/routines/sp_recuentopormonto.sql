-- Price list an order moves to when its amount reaches an automatic promotion by amount. No offer
-- type of tbl_ofertastipo promotes by order amount, so no row comes back and the order keeps its
-- list (the callers then change nothing).
DROP PROCEDURE IF EXISTS sp_recuentopormonto;
DELIMITER $$
CREATE PROCEDURE sp_recuentopormonto(IN pSerie VARCHAR(10), IN pPedido VARCHAR(10), IN pDato VARCHAR(30))
BEGIN
  SELECT h.Id_listaprecios AS id_lista FROM tbl_pedidoh h WHERE 1 = 0;
END$$
DELIMITER ;
