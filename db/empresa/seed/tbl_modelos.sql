INSERT INTO tbl_modelos (id, id_marca, Descripcion, Comentarios, Estado) VALUES (1, 1, 'ESTANDAR', 'SIN MODELO', 1);
