INSERT INTO tbl_tes_cuenta (id_banco, id_moneda, numero, alias, titular, tipo, activo) VALUES
 ('02', 1, '191-0000001-0-01', 'BCP SOLES', 'EMPRESA DEMO', 'CORRIENTE', 1),
 ('11', 2, '0011-0000-0200000001', 'BBVA DOLARES', 'EMPRESA DEMO', 'CORRIENTE', 1);
