INSERT INTO tbl_paises (id, descripcion) VALUES
 (604, 'PERU'), (156, 'CHINA'), (840, 'ESTADOS UNIDOS'), (76, 'BRASIL'), (152, 'CHILE'), (276, 'ALEMANIA'), (724, 'ESPAÑA');
