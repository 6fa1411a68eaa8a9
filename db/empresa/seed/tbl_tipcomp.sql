INSERT INTO tbl_tipcomp (id, Descripcion, facturacion, requiere_ruc) VALUES
 ('01','FACTURA',1,1), ('03','BOLETA DE VENTA',1,0), ('07','NOTA DE CREDITO',1,0), ('08','NOTA DE DEBITO',1,0);
