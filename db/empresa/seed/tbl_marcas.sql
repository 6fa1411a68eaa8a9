INSERT INTO tbl_marcas (id, Descripcion, Comentarios, Estado) VALUES (1, 'GENERICA', 'SIN MARCA', 1);
