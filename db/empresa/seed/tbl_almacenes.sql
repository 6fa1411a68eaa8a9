INSERT INTO tbl_almacenes (id, Descripcion, Estado) VALUES (1, 'ALMACEN PRINCIPAL', 1);
