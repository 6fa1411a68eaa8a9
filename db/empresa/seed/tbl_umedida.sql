INSERT INTO tbl_umedida (Abreviatura, Descripcion, sunat) VALUES ('UND', 'UNIDAD', 'NIU'), ('KG', 'KILOGRAMO', 'KGM'), ('CJA', 'CAJA', 'BX'), ('SRV', 'SERVICIO', 'ZZ');
