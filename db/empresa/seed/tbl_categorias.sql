INSERT INTO tbl_categorias (id, Descripcion, Comentarios, Estado) VALUES (1, 'GENERAL', 'CATEGORIA POR DEFECTO', 1), (2, 'BEBIDAS', NULL, 1);
