-- Customer addresses with their ubigeo names and delivery zone (Cliente, Pedido, Guiadoc).
CREATE OR REPLACE VIEW vw_cliedirecciones_zona AS
SELECT d.id_cliente, d.id_direccion, IFNULL(d.Tipo, '') AS Tipo, d.Direccion, d.id_ubigeo,
       u.Distrito, u.Provincia, u.Region, z.id AS id_Zona, z.Zona,
       CONCAT(IFNULL(d.Tipo, ''), ' - ', IFNULL(d.Direccion, '')) AS Descripcion
  FROM tbl_cliedireciones d
  LEFT JOIN tbl_ubigeo u ON u.id = d.id_ubigeo
  LEFT JOIN tbl_ubigeo_zona z ON z.id_ubigeo = d.id_ubigeo;
