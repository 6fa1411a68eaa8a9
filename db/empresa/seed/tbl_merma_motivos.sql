INSERT INTO tbl_merma_motivos (id, nombre, categoria, orden, activo) VALUES
 (1, 'MERMA NORMAL DE PROCESO', 'NORMAL', 1, 1),
 (2, 'EVAPORACION / COCCION', 'NORMAL', 2, 1),
 (3, 'PRODUCTO QUEMADO O DAÑADO', 'DESMEDRO', 3, 1),
 (4, 'DERRAME O CAIDA', 'DESMEDRO', 4, 1),
 (5, 'INSUMO VENCIDO', 'DESMEDRO', 5, 1);
