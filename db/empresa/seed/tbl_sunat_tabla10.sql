INSERT INTO tbl_sunat_tabla10 (codigo, descripcion_corta, descripcion, vigente) VALUES
 ('01', 'FACTURA', 'Factura', 1),
 ('03', 'BOLETA', 'Boleta de venta', 1),
 ('07', 'N/CRÉDITO', 'Nota de crédito', 1),
 ('08', 'N/DÉBITO', 'Nota de débito', 1),
 ('12', 'TICKET', 'Ticket o cinta emitido por máquina registradora', 1),
 ('14', 'SERV. PÚBLICOS', 'Recibo por servicios públicos', 1),
 ('50', 'DUA', 'Declaración Única de Aduanas - Importación definitiva', 1);
