INSERT INTO tbl_metodos (id, descripcion, grupo, Estado, comporta) VALUES
 (1, 'EFECTIVO', 0, 1, 1),
 (2, 'TARJETA VISA', 0, 1, 1),
 (3, 'TARJETA MASTERCARD', 0, 1, 1),
 (4, 'TRANSFERENCIA', 0, 1, 1),
 (5, 'YAPE / PLIN', 0, 1, 1),
 (16, 'CUPON', 0, 1, 1),
 (50, 'GASTOS VARIOS', 1, 1, -1),
 (51, 'PAGO A PROVEEDORES', 1, 1, -1),
 (52, 'MOVILIDAD', 1, 1, -1),
 (56, 'ENTREGA A CAJA CHICA', 1, 1, -1);
