-- Dispatch guide with its lines, one row per line (the XML of the guide, Guias21, and its PDF,
-- HeaderGuiasPageEvent): header, recipient, transfer (reason, start date, weight), vehicle, driver
-- and, for a vehicle of a carrier company of tipo T or A, public transport (mode 01) by that carrier.
CREATE OR REPLACE VIEW vw_detalleguias AS
SELECT g.id_terminal AS serie, g.id_venta AS documento, d.Secuencia AS secuencia, d.Secuencia AS item,
       CAST(g.FechaHora AS DATE) AS Fecha, TIME_FORMAT(g.FechaHora, '%H:%i:%s') AS hora,
       g.FechaPartida AS InicioTraslado, g.FechaPartida,
       g.id_cliente, g.Cliente AS cliente, c.id_tipdoc AS tipclie, IFNULL(g.DirEntrega, 0) AS dir_Entrega,
       g.id_almacen AS almacen, g.id_almacen, g.Tramo2, g.OC AS oc, g.Comentarios AS observaciones,
       CASE IFNULL(g.id_tipmov, '01') WHEN '01' THEN 'VENTA' WHEN '02' THEN 'COMPRA'
            WHEN '04' THEN 'TRASLADO ENTRE ESTABLECIMIENTOS' WHEN '13' THEN 'OTROS' ELSE g.id_tipmov END AS Motivo,
       IF(g.PesoBruto > 0, g.PesoBruto,
          (SELECT SUM(x.Cantidad * IFNULL(ax.peso, 0)) FROM tbl_guiasd x LEFT JOIN tbl_articulos ax ON ax.id = x.id_articulo
            WHERE x.id_terminal = g.id_terminal AND x.id_venta = g.id_venta)) AS PesoBruto,
       m.Placa, m.Registro AS registro, m.Descripcion AS caracteristicas,
       t.Nombres, t.Apellidos, t.Licencia, t.Identificacion, IFNULL(t.Tipo, '1') AS Tipo,
       IF(e.tipo IN ('T', 'A'), '01', '02') AS TransportModeCode,
       e.RUC AS RucTransportista, e.RazonSocial AS RazonSocialTransportista,
       d.id_articulo AS id_Articulo, IFNULL(a.Descripcion, '') AS descripcion, COALESCE(u.Abreviatura, a.Umedida, '') AS umedida,
       d.Cantidad AS cantidad, d.Comentarios AS comentarios
  FROM tbl_guiash g
  JOIN tbl_guiasd d ON d.id_terminal = g.id_terminal AND d.id_venta = g.id_venta
  LEFT JOIN tbl_clientes c ON c.ruc = g.id_cliente
  LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
  LEFT JOIN tbl_umedida u ON u.id = a.Umedida
  LEFT JOIN tbl_movilidades m ON m.id = g.id_camion
  LEFT JOIN tbl_transportistas t ON t.id = g.id_chofer
  LEFT JOIN tbl_transp_empresas e ON e.id = m.id_transp_emp;
