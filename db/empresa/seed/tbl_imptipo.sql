INSERT INTO tbl_imptipo (id, Descripcion) VALUES
 (1, 'MATRICIAL'),
 (2, 'TICKET 80 MM (TERMICA)'),
 (3, 'A4 PDF (LASER / INYECCION)');
