INSERT INTO tbl_imptipo (id, Descripcion) VALUES
 (1, 'MATRICIAL'),
 (2, 'LASER / INYECCION'),
 (3, 'TERMICA (TICKETERA)');
