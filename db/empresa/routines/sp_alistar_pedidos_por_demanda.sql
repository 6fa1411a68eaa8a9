-- Lists for the route planner the registered orders (Estado 3) to be dispatched on pFecha that are
-- not listed yet, with the delivery zone of their address' ubigeo, the truck and driver the order
-- already names, and the weight and volume of their goods.
DROP PROCEDURE IF EXISTS sp_alistar_pedidos_por_demanda;
DELIMITER $$
CREATE PROCEDURE sp_alistar_pedidos_por_demanda(IN pFecha DATE)
BEGIN
  INSERT IGNORE INTO tbl_pedidod_packing (id_terminal, id_venta, FechaEntrega, id_Zona, id_Camion, id_chofer, Peso, Volumen, estado)
  SELECT h.id_terminal, h.id_venta, pFecha,
         (SELECT z.id FROM tbl_cliedireciones c JOIN tbl_ubigeo_zona z ON z.id_ubigeo = c.id_ubigeo
           WHERE c.id_cliente = h.id_cliente AND c.id_direccion = IFNULL(h.dirEntrega, 0) LIMIT 1),
         NULLIF(h.id_camion, 0), NULLIF(h.id_chofer, 0),
         IFNULL(SUM(d.Cantidad * IFNULL(a.peso, 0)), 0), IFNULL(SUM(d.Cantidad * IFNULL(a.volumen, 0)), 0), 1
    FROM tbl_pedidoh h
    JOIN tbl_pedidod d ON d.id_terminal = h.id_terminal AND d.id_venta = h.id_venta AND d.Estado <> 99
    LEFT JOIN tbl_articulos a ON a.id = d.id_articulo
   WHERE h.FechaDespacho = pFecha AND h.Estado = 3
   GROUP BY h.id_terminal, h.id_venta;
END$$
DELIMITER ;
