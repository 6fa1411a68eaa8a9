-- Last unit price at which a customer bought an item (its latest invoice or sales receipt that is
-- not void), 0 when it never did.
DROP FUNCTION IF EXISTS Last_Price;
DELIMITER $$
CREATE FUNCTION Last_Price(pArticulo VARCHAR(30), pCliente VARCHAR(20)) RETURNS DECIMAL(18,5)
READS SQL DATA
BEGIN
  DECLARE vP DECIMAL(18,5) DEFAULT NULL;
  SELECT d.Precio INTO vP
    FROM tbl_ventad d JOIN tbl_ventah v ON v.TipDoc = d.TipDoc AND v.id_terminal = d.id_terminal AND v.id_venta = d.id_venta
   WHERE d.id_articulo = pArticulo AND v.id_cliente = pCliente AND v.TipDoc IN ('01', '03') AND v.Estado <> 99 AND d.Flag = 'P'
   ORDER BY v.FechaHora DESC, v.id_venta DESC LIMIT 1;
  RETURN IFNULL(vP, 0);
END$$
DELIMITER ;
