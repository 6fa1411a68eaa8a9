-- Exits from stock valued at their cost, by month (periodo yyyy-mm) and the user who made them;
-- clase_salida is VENTA for sales and MANUAL for every other exit (losses, consumption, transfers).
CREATE OR REPLACE VIEW vw_salidas_valorizadas AS
SELECT DATE_FORMAT(h.FechaHora, '%Y-%m') AS periodo, IFNULL(NULLIF(h.Usuario, ''), 'SIN USUARIO') AS responsable,
       IFNULL(t.Descripcion, CONCAT('TIPO ', d.id_tipmov)) AS tipo_movimiento,
       CASE WHEN d.id_tipmov = 1 THEN 'VENTA' ELSE 'MANUAL' END AS clase_salida,
       h.FechaHora AS fecha, CONCAT(d.id_articulo, ' - ', IFNULL(a.Descripcion, '')) AS articulo,
       d.Cantidad AS cantidad, d.Costo AS costo_unit, d.Total AS valor,
       CONCAT(al.Descripcion, ' / Salida ', d.Voucher, IF(IFNULL(h.Referencia1, '') = '', '', CONCAT(' / ', h.Referencia1))) AS referencia
  FROM tbl_inventad d
  JOIN tbl_inventah h ON h.id_almacen = d.id_almacen AND h.ClaseMov = d.ClaseMov AND h.Voucher = d.Voucher
  LEFT JOIN tbl_tipmov t ON t.id = d.id_tipmov AND t.Clase = d.ClaseMov
  LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
  LEFT JOIN tbl_almacenes al ON al.id = d.id_almacen
 WHERE d.ClaseMov = 'Salida';
