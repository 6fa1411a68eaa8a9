-- Customer list (Clientes): ruc first, it is the key the list passes to Cliente.Cargar. distrito is for
-- the statement of account (PDFEstadodecuenta); distrito, provincia and region for the dispatch guide's address.
CREATE OR REPLACE VIEW vw_clientes AS
SELECT c.ruc, c.id_tipdoc AS tipdoc, c.Nombre AS razon_social, IFNULL(c.Comercial, '') AS comercial,
       IFNULL(c.Direccion, '') AS direccion,
       IFNULL(CONCAT(u.Distrito, ' - ', u.Provincia, ' - ', u.Region), '') AS ubigeo,
       IFNULL(c.Telefonos, '') AS telefonos, IFNULL(c.email, '') AS email,
       IFNULL(cp.Descripcion, '') AS condpago, IFNULL(lp.Descripcion, '') AS lista_precios,
       CASE c.Estado WHEN 1 THEN 'Activo' WHEN 99 THEN 'Error RUC' ELSE 'Inactivo' END AS estado,
       IFNULL(u.Distrito, '') AS distrito, IFNULL(u.Provincia, '') AS provincia, IFNULL(u.Region, '') AS region
  FROM tbl_clientes c
  LEFT JOIN tbl_ubigeo u ON u.id = c.id_ubigeo
  LEFT JOIN tbl_condpago cp ON cp.id = c.id_condpago
  LEFT JOIN tbl_listapreciosh lp ON lp.id = c.id_listaprecios;
