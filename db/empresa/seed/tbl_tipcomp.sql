INSERT INTO tbl_tipcomp (id, Descripcion, facturacion, requiere_ruc) VALUES
 ('01','FACTURA',1,1), ('03','BOLETA DE VENTA',1,0), ('07','NOTA DE CREDITO',1,0), ('08','NOTA DE DEBITO',1,0);
-- Order types (facturacion 2): the document each issues (td_comprobante), whether it needs a RUC,
-- whether it carries a dispatch guide (AUTO with the invoice, DIFE: stock leaves with the guide)
-- and the flow steps FlujoPedido runs for it.
INSERT INTO tbl_tipcomp (id, Descripcion, facturacion, pasos_flujo, requiere_ruc, td_comprobante, genera_guia, guia_modo, estado_destino) VALUES
 ('01','PEDIDO FACTURA',2,'COMPROBANTE,INVENTARIO,CUENTASXCOBRAR,PDF',1,'01',0,NULL,5),
 ('03','PEDIDO BOLETA',2,'COMPROBANTE,INVENTARIO,CUENTASXCOBRAR,PDF',0,'03',0,NULL,5),
 ('19','PEDIDO FACTURA CON GUIA',2,'GUIA,COMPROBANTE,INVENTARIO,CUENTASXCOBRAR,PDF',1,'01',1,'AUTO',5),
 ('39','PEDIDO BOLETA CON GUIA',2,'GUIA,COMPROBANTE,INVENTARIO,CUENTASXCOBRAR,PDF',0,'03',1,'AUTO',5),
 ('91','PEDIDO FACTURA GUIA DIFERIDA',2,'COMPROBANTE,CUENTASXCOBRAR,PDF',1,'01',1,'DIFE',5),
 ('93','PEDIDO BOLETA GUIA DIFERIDA',2,'COMPROBANTE,CUENTASXCOBRAR,PDF',0,'03',1,'DIFE',5),
 ('09','GUIA DE REMISION',1,NULL,0,NULL,1,NULL,0);
