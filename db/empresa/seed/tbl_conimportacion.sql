INSERT INTO tbl_conimportacion (id, descripcion) VALUES
 (1, 'FLETE INTERNACIONAL'), (2, 'SEGURO'), (3, 'AD VALOREM'), (4, 'AGENTE DE ADUANA'), (5, 'ALMACENAJE'), (6, 'TRANSPORTE LOCAL');
