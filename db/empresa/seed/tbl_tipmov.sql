INSERT INTO tbl_tipmov (id, Clase, Descripcion, Sunat, Transferencia, Reservado, Guia, ExigeCosto, AfectaPromedio, Estado) VALUES
 (1, 'Ingreso', 'COMPRA', '02', 0, 0, 0, 1, 1, 1),
 (2, 'Ingreso', 'INGRESO DE PRODUCCION', '19', 0, 0, 0, 0, 1, 1),
 (3, 'Ingreso', 'SALDO INICIAL', '16', 0, 0, 0, 1, 1, 1),
 (4, 'Ingreso', 'INGRESO SIN ORDEN DE COMPRA', '02', 0, 1, 0, 0, 1, 1),
 (20, 'Ingreso', 'INGRESO POR TRANSFERENCIA', '11', 0, 1, 0, 0, 1, 1),
 (30, 'Ingreso', 'AJUSTE POR SOBRANTE', '99', 0, 1, 0, 0, 0, 1),
 (40, 'Ingreso', 'DEVOLUCION DE CLIENTE', '24', 0, 1, 1, 0, 0, 1),
 (1, 'Salida', 'VENTA', '01', 0, 1, 0, 0, 0, 1),
 (2, 'Salida', 'CONSUMO DE PRODUCCION', '10', 0, 1, 0, 0, 0, 1),
 (10, 'Salida', 'SALIDA POR GUIA DE REMISION', '01', 0, 1, 1, 0, 0, 1),
 (20, 'Salida', 'TRANSFERENCIA ENTRE ALMACENES', '11', 1, 0, 0, 0, 0, 1),
 (30, 'Salida', 'AJUSTE POR PERDIDA O MERMA', '99', 0, 1, 0, 0, 0, 1);
