INSERT INTO tbl_umedida (id, Medida, Abreviatura, Descripcion, sunat) VALUES
 ('01', 'UNIDAD', 'UND', 'UNIDAD', 'NIU'), ('02', 'KILOGRAMO', 'KG', 'KILOGRAMO', 'KGM'),
 ('03', 'CAJA', 'CJA', 'CAJA', 'BX'), ('04', 'SERVICIO', 'SRV', 'SERVICIO', 'ZZ');
