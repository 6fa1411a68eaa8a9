INSERT INTO tbl_tomainventas (Id, estado) VALUES
 (1, 'PENDIENTE'), (2, 'EN CONTEO'), (3, 'CONCLUIDO'), (4, 'AJUSTADO'), (99, 'ANULADO');
