-- Línea base: el esquema tal como lo crea db/load.sh (tablas, vistas y rutinas de db/empresa).
SELECT 1;
