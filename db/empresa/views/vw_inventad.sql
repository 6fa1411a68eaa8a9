-- Inventory voucher lines with their header (the kardex).
CREATE OR REPLACE VIEW vw_inventad AS
SELECT d.id_almacen, al.Descripcion AS Almacen, d.ClaseMov, d.id_tipmov, t.Descripcion AS TipMov,
       d.Voucher, d.Secuencia, DATE(h.FechaHora) AS Fecha, TIME(h.FechaHora) AS Hora,
       d.id_articulo, a.Descripcion, IFNULL(u.Abreviatura, a.Umedida) AS umedida,
       d.Cantidad, d.CostoCompra, d.Costo, d.Total,
       h.Referencia1, h.Referencia2, h.Referencia3, h.Socio, h.Usuario
  FROM tbl_inventad d
  LEFT JOIN tbl_inventah h ON h.id_almacen = d.id_almacen AND h.ClaseMov = d.ClaseMov AND h.Voucher = d.Voucher
  LEFT JOIN tbl_almacenes al ON al.id = d.id_almacen
  LEFT JOIN tbl_tipmov t ON t.id = d.id_tipmov AND t.Clase = d.ClaseMov
  LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
  LEFT JOIN tbl_umedida u ON u.id = a.Umedida;
