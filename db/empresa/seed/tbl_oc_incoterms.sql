INSERT INTO tbl_oc_incoterms (codigo_incoterm, descripcion, activo) VALUES
 ('EXW', 'En fábrica', 1),
 ('FCA', 'Franco transportista', 1),
 ('FOB', 'Franco a bordo', 1),
 ('CFR', 'Costo y flete', 1),
 ('CIF', 'Costo, seguro y flete', 1),
 ('DAP', 'Entregado en lugar', 1),
 ('DDP', 'Entregado con derechos pagados', 1);
