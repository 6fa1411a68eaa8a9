INSERT INTO tbl_oc_tipos_compra (codigo, descripcion, activo) VALUES
 ('LOCAL', 'Compra local (nacional)', 1),
 ('IMPORTADA', 'Compra importada (comercio exterior)', 1);
