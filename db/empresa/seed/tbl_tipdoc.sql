INSERT INTO tbl_tipdoc (id, Descripcion) VALUES
 (0, 'OTROS'), (1, 'DNI'), (4, 'CARNET DE EXTRANJERIA'), (6, 'RUC'), (7, 'PASAPORTE');
