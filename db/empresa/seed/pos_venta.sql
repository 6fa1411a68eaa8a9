-- Rows a sale on the point of sale needs: the walk-in client "0" the POS starts each order with,
-- a DNI and a RUC client, three items on price list 1 offered on the touch menu, and their stock
-- in the terminal's warehouse (1), and a dollar exchange rate (the POS carries the latest one
-- forward to today).
INSERT IGNORE INTO tbl_clientes (id_tipdoc, Nombre, Comercial, Direccion, ruc, Contacto, Telefonos, email, id_condpago, id_listaprecios, Cliente, Estado)
VALUES ('0', 'CLIENTES VARIOS', '', '-', '0', '', '', '', 1, 1, 1, 1),
       ('1', 'JUAN PEREZ GOMEZ', '', 'AV. LOS PINOS 120', '45678912', 'JUAN PEREZ', '987654321', 'juan.perez@example.com', 1, 1, 1, 1),
       ('6', 'COMERCIAL ANDINA S.A.C.', 'ANDINA', 'JR. HUALLAGA 350', '20512345678', 'ROSA QUISPE', '014567890', 'ventas@andina.example.com', 1, 1, 1, 1);

INSERT IGNORE INTO tbl_articulos (id, Descripcion, Umedida, id_categorias, id_tax, Inventariable, estado)
VALUES ('POS001', 'GASEOSA 500 ML', '01', 2, 1, 1, 1),
       ('POS002', 'AGUA MINERAL 625 ML', '01', 2, 1, 1, 1),
       ('POS003', 'GALLETA VAINILLA', '01', 1, 1, 1, 1);

INSERT IGNORE INTO tbl_listadepreciosdn (id, Id_Articulo, Valv, Precio, Igv, dscto)
VALUES (1, 'POS001', 2.54237, 3.00000, 18, 0),
       (1, 'POS002', 1.69492, 2.00000, 18, 0),
       (1, 'POS003', 1.27119, 1.50000, 18, 0);

INSERT IGNORE INTO tbl_menurest (id_Articulo, id_Atencion) VALUES ('POS001', 1), ('POS002', 1), ('POS003', 1);

INSERT IGNORE INTO tbl_stock (id_almacen, id_articulo, Stock_Dispo, stock_comp, c_Promedio, c_total)
VALUES (1, 'POS001', 100, 0, 1.5, 150), (1, 'POS002', 100, 0, 1.0, 100), (1, 'POS003', 100, 0, 0.8, 80);

INSERT IGNORE INTO tbl_tc (id_moneda, Fecha, Compra, Venta, origen, usuario_registro, fecha_registro)
VALUES (2, '2024-01-02', 3.7000, 3.7100, 'MANUAL', 'admin', NOW());
