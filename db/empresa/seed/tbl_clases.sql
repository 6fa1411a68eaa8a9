INSERT INTO tbl_clases (id, Descripcion) VALUES (1, 'Ingreso'), (2, 'Salida');
