-- One row per line of an imported purchase order, grouped by its PI / container reference.
-- ETD is the first tracking event of the order, ETA the latest estimated date among its events,
-- and the arrival at the warehouse is the order's estimated delivery date.
CREATE OR REPLACE VIEW vw_oc_detalle_contenedores AS
SELECT o.id_oc,
       o.numero_oc AS correlativo,
       p.nombre AS proveedor,
       o.referencia_pi AS pi,
       d.codigo_producto,
       d.descripcion,
       d.cantidad_por_caja,
       d.num_cajas,
       d.cantidad AS unidades,
       d.precio_unitario AS fob_unit,
       d.precio_unitario * d.cantidad_por_caja AS fob_caja,
       d.cantidad * d.precio_unitario AS monto_total,
       o.moneda,
       (SELECT MIN(t.fecha_evento) FROM tbl_oc_tracking_importacion t WHERE t.id_oc = o.id_oc) AS etd,
       (SELECT MAX(t.fecha_estimada) FROM tbl_oc_tracking_importacion t WHERE t.id_oc = o.id_oc) AS eta,
       o.fecha_entrega_estimada AS eta_almacen,
       MONTH(o.fecha_entrega_estimada) AS mes_llegada,
       o.estado AS estado_oc
  FROM tbl_oc_ordenes_compra o
  JOIN tbl_oc_detalles d ON d.id_oc = o.id_oc
  LEFT JOIN tbl_oc_proveedores p ON p.id_proveedor = o.id_proveedor
 WHERE o.tipo_compra = 'IMPORTADA';
