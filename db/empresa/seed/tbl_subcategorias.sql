INSERT INTO tbl_subcategorias (id, Descripcion, Comentarios, Estado) VALUES (1, 'GENERAL', 'SUBCATEGORIA POR DEFECTO', 1), (2, 'GASEOSAS', NULL, 1);
