-- Inventory vouchers. MovimientodeInventario reads the columns by position (0 id_almacen,
-- 2 ClaseMov, 3 id_tipmov, 5 Voucher) and the voucher PDF (HeaderVarios) prints 1, 10, 11, 12.
CREATE OR REPLACE VIEW vw_inventah AS
SELECT h.id_almacen, al.Descripcion AS Almacen, h.ClaseMov, h.id_tipmov, t.Descripcion AS TipMov,
       h.Voucher, DATE(h.FechaHora) AS Fecha, TIME(h.FechaHora) AS Hora,
       h.Referencia1, h.Referencia2, h.Referencia3, h.Socio, h.Usuario,
       h.AlmDestino, h.VouDestino, h.Comentarios, h.Estado,
       (SELECT IFNULL(SUM(d.Total), 0) FROM tbl_inventad d
         WHERE d.id_almacen = h.id_almacen AND d.ClaseMov = h.ClaseMov AND d.Voucher = h.Voucher) AS Total
  FROM tbl_inventah h
  LEFT JOIN tbl_almacenes al ON al.id = h.id_almacen
  LEFT JOIN tbl_tipmov t ON t.id = h.id_tipmov AND t.Clase = h.ClaseMov;
