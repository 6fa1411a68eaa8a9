INSERT INTO tbl_tax (id, Descripcion, Defecto) VALUES (1, 'IGV 18%', 1), (2, 'EXONERADO', 0), (3, 'INAFECTO', 0);
