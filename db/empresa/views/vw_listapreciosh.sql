-- Price lists with their currency.
CREATE OR REPLACE VIEW vw_listapreciosh AS
SELECT h.id, h.Descripcion, m.Descripcion AS moneda, h.id_master, h.Impuestos, h.Desde, h.Hasta, h.Estado
  FROM tbl_listapreciosh h
  LEFT JOIN tbl_monedas m ON m.id = h.id_Moneda;
