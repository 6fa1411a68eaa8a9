INSERT INTO tbl_flujodocumentos_tipdocs (TipDoc, Descripcion, Categoria) VALUES
 ('PD', 'Pedido', 'Venta'), ('OC', 'Orden de compra', 'Compra'), ('01', 'Factura', 'Comprobante'),
 ('03', 'Boleta de venta', 'Comprobante'), ('07', 'Nota de crédito', 'Comprobante'), ('08', 'Nota de débito', 'Comprobante'),
 ('09', 'Guía de remisión', 'Traslado'), ('SA', 'Salida de almacén', 'Inventario'), ('IN', 'Ingreso de almacén', 'Inventario'),
 ('EN', 'Entrada de almacén', 'Inventario');
