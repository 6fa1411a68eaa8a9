INSERT INTO tbl_default (id, Descripcion, dato) VALUES (1, 'LISTA DE PRECIOS POR DEFECTO', '1');
