-- Route planner list (Planificadorderutas): 0 serie, 1 pedido, 2 Entrega (date) by position.
CREATE OR REPLACE VIEW vw_pedidod_packing AS
SELECT p.id_terminal AS Serie, p.id_venta AS Pedido, p.FechaEntrega AS Entrega, h.Cliente,
       IFNULL(z.Zona, '') AS Zona, IFNULL(m.Placa, '') AS Camion,
       IFNULL(CONCAT(t.Nombres, ' ', IFNULL(t.Apellidos, '')), '') AS Chofer,
       p.Peso, p.Volumen, h.Venta AS Total,
       CASE p.estado WHEN 1 THEN 'Listado' WHEN 2 THEN 'Preparado' ELSE p.estado END AS Estado
  FROM tbl_pedidod_packing p
  JOIN tbl_pedidoh h ON h.id_terminal = p.id_terminal AND h.id_venta = p.id_venta
  LEFT JOIN (SELECT id, MIN(Zona) AS Zona FROM tbl_ubigeo_zona GROUP BY id) z ON z.id = p.id_Zona
  LEFT JOIN tbl_movilidades m ON m.id = p.id_Camion
  LEFT JOIN tbl_transportistas t ON t.id = p.id_chofer;
