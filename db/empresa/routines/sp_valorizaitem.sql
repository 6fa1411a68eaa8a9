-- Writes an item's last purchase cost (the cost of its latest entry by purchase, production,
-- opening balance or direct entry) into tbl_articulos.costo_ultimo.
DROP PROCEDURE IF EXISTS sp_valorizaItem;
DELIMITER $$
CREATE PROCEDURE sp_valorizaItem(IN p_id VARCHAR(30))
BEGIN
  UPDATE tbl_articulos a
     SET a.costo_ultimo = IFNULL((SELECT d.CostoCompra FROM tbl_inventad d
                                    JOIN tbl_inventah h ON h.id_almacen = d.id_almacen AND h.ClaseMov = d.ClaseMov AND h.Voucher = d.Voucher
                                   WHERE d.id_articulo = p_id AND d.ClaseMov = 'Ingreso' AND d.id_tipmov IN (1, 2, 3, 4)
                                     AND d.CostoCompra > 0
                                   ORDER BY h.FechaHora DESC, d.Voucher DESC LIMIT 1), a.costo_ultimo)
   WHERE a.id = p_id;
END$$
DELIMITER ;
