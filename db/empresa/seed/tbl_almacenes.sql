INSERT INTO tbl_almacenes (id, Descripcion, Direccion, Contacto, Estado, Establecimiento, Ubigeo) VALUES
 (1, 'ALMACEN PRINCIPAL', 'AV. PRINCIPAL 100', 'JEFE DE ALMACEN', 1, '0000', '150101'),
 (2, 'ALMACEN TIENDA', 'JR. COMERCIO 200', 'ENCARGADO DE TIENDA', 1, '0001', '150101');
