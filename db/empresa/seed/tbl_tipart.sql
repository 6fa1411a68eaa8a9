INSERT INTO tbl_tipart (id, Descripcion) VALUES ('01', 'MERCADERIA'), ('02', 'PRODUCTO TERMINADO'), ('03', 'MATERIA PRIMA'), ('04', 'SERVICIO');
