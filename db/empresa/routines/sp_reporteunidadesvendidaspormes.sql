-- Refills tbl_tmpreport2 with the units sold (Flag P lines of invoices and receipts not voided) and
-- their sale value, per month (yyyy-MM) and item, for sales dated pDesde to pHasta (both included).
DROP PROCEDURE IF EXISTS sp_reporteunidadesvendidaspormes;
DELIMITER $$
CREATE PROCEDURE sp_reporteunidadesvendidaspormes(IN pDesde DATE, IN pHasta DATE)
BEGIN
  DELETE FROM tbl_tmpreport2;
  INSERT INTO tbl_tmpreport2 (Mes, id_articulo, descripcion, umedida, Unidades, Venta)
  SELECT DATE_FORMAT(h.Fecha, '%Y-%m'), d.id_articulo, MAX(IFNULL(a.Descripcion, d.Glosa)), MAX(a.Umedida),
         SUM(d.Cantidad), SUM(d.Venta)
    FROM tbl_ventah h
    JOIN tbl_ventad d ON d.TipDoc = h.TipDoc AND d.id_terminal = h.id_terminal AND d.id_venta = h.id_venta
    LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
   WHERE h.TipDoc IN ('01', '03') AND h.Estado <> 99 AND d.Flag = 'P' AND h.Fecha BETWEEN pDesde AND pHasta
   GROUP BY DATE_FORMAT(h.Fecha, '%Y-%m'), d.id_articulo
   ORDER BY 1, 2;
END$$
DELIMITER ;
