-- Item prices by price list under the names the sales-document editor (Venta/VentaItem) reads:
-- the price list items of tbl_listadepreciosdn (a medida_venta of 0 sells by 1).
CREATE OR REPLACE VIEW tbl_listapreciosd AS
SELECT id AS id_listaprecios, Id_Articulo AS id_articulo, Precio AS precio, dscto AS descuento,
       IF(medida_venta > 0, medida_venta, 1) AS MedidaVenta
  FROM tbl_listadepreciosdn;
