-- The daily tasks TareasDiarias runs (one station a day takes each by updating its row).
INSERT INTO tbl_tareas_sistema (tarea, activa, en_curso) VALUES
 ('TIPO_CAMBIO', 1, 0),
 ('SIRE_COMPRAS', 1, 0);
