INSERT INTO tbl_flujodocumentos_eventos (Evento, Descripcion, Color, Orden) VALUES
 ('B', 'Borrador', '#6b7280', 1), ('P', 'Pedido registrado', '#1d4ed8', 2), ('O', 'Orden de compra', '#7c3aed', 3),
 ('R', 'Stock reservado', '#b45309', 4), ('V', 'Pedido aprobado', '#15803d', 5), ('G', 'Guía de remisión emitida', '#0e7490', 6),
 ('F', 'Comprobante emitido', '#047857', 7), ('K', 'Packing / despacho', '#a16207', 8), ('S', 'Salida de almacén', '#b91c1c', 9),
 ('I', 'Ingreso a almacén', '#166534', 10), ('C', 'Nota de crédito', '#be123c', 11), ('D', 'Nota de débito', '#9a3412', 12),
 ('Y', 'Cobranza', '#0f766e', 13), ('A', 'Anulación', '#991b1b', 14);
