INSERT INTO tbl_almacenes (id, Descripcion, Direccion, Contacto, Estado) VALUES
 (1, 'ALMACEN PRINCIPAL', 'AV. PRINCIPAL 100', 'JEFE DE ALMACEN', 1),
 (2, 'ALMACEN TIENDA', 'JR. COMERCIO 200', 'ENCARGADO DE TIENDA', 1);
