-- Series 1 (main branch): orders (PD), dispatch guides (09, printed T001), invoices (01, F001) and
-- sales receipts (03, B001), all taking goods from warehouse 1.
INSERT INTO tbl_terminales (id, tipdoc, Descripcion, Direccion, Telefonos, Correlativo, ListPrecios, id_almacen, Estado) VALUES
 (1, 'PD', 'PEDIDOS OFICINA PRINCIPAL', 'AV. PRINCIPAL 100', '01-4000000', 0, 1, 1, 1),
 (1, '09', 'GUIAS T001', 'AV. PRINCIPAL 100', '01-4000000', 0, 1, 1, 1),
 (1, '01', 'FACTURAS F001', 'AV. PRINCIPAL 100', '01-4000000', 0, 1, 1, 1),
 (1, '03', 'BOLETAS B001', 'AV. PRINCIPAL 100', '01-4000000', 0, 1, 1, 1);
