INSERT INTO tbl_imppaper (id, Descripcion, Copias, Fuente) VALUES
 (1, 'TICKET 58 MM', 1, 6),
 (2, 'TICKET 80 MM', 1, 7),
 (3, 'HOJA A4', 1, 9),
 (4, 'TICKET 76 MM MATRICIAL', 1, 6);
