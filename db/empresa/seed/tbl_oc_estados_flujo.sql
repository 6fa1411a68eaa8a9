INSERT INTO tbl_oc_estados_flujo (estado, tipo_compra, orden_flujo, permite_edicion, requiere_aprobacion) VALUES
 ('BORRADOR', 'AMBOS', 1, 1, 0),
 ('PENDIENTE_APROBACION', 'AMBOS', 2, 0, 1),
 ('RECHAZADA', 'AMBOS', 3, 1, 0),
 ('APROBADA', 'AMBOS', 4, 0, 0),
 ('VALORIZADA', 'IMPORTADA', 5, 0, 0),
 ('EN_PROCESO', 'AMBOS', 6, 0, 0),
 ('RECIBIDA_PARCIAL', 'AMBOS', 7, 0, 0),
 ('RECIBIDA_TOTAL', 'AMBOS', 8, 0, 0),
 ('CERRADA', 'AMBOS', 9, 0, 0),
 ('CANCELADA', 'AMBOS', 10, 0, 0);
