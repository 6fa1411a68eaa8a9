-- The baseline: the schema db/load.sh creates counts as the first script of the update repository
-- (SincronizadorEsquema only updates a database that has one).
INSERT INTO tbl_bd_versiones (carpeta, archivo, aplicado_en, aplicado_por, equipo, duracion_ms, resultado, mensaje) VALUES
 ('2026-01-01', 'Estructura/linea_base.sql', NOW(), 'db/load.sh', 'servidor', 0, 'OK', 'LINEA BASE: esquema creado por db/load.sh');
