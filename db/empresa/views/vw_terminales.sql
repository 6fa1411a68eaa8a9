-- Series (points of sale) as PuntosVenta lists them: column 0 the document type and column 1 the
-- series number (PuntosVenta.Editar hands both to Terminal.Cargar); Usuario lists the same rows
-- to assign them to a user.
CREATE OR REPLACE VIEW vw_terminales AS
SELECT t.tipdoc AS tipdoc,
       t.id AS id,
       t.Descripcion AS Descripcion,
       (SELECT c.Descripcion FROM tbl_tipcomp c WHERE c.id = t.tipdoc ORDER BY c.facturacion LIMIT 1) AS Documento,
       t.Direccion AS Direccion,
       a.Descripcion AS Almacen,
       t.Correlativo AS Correlativo,
       CASE WHEN t.Estado = 1 THEN 'Activo' ELSE 'Inactivo' END AS Situacion
  FROM tbl_terminales t
  LEFT JOIN tbl_almacenes a ON a.id = t.id_almacen;
