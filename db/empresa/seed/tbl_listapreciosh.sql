INSERT INTO tbl_listapreciosh (id, Descripcion, id_Moneda, id_master, Impuestos, Desde, Hasta, Estado) VALUES
 (1, 'LISTA GENERAL', 1, 1, 1, '2020-01-01', '2099-12-31', 1);
