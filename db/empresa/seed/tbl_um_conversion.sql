INSERT INTO tbl_um_conversion (id, nombre, Descripcion, activo) VALUES ('CJ12', 'CAJA X 12', 'CAJA DE 12 UNIDADES', 1);
