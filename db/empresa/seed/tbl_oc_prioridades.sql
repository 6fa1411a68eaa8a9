INSERT INTO tbl_oc_prioridades (codigo, descripcion, orden, activo) VALUES
 ('BAJA', 'Prioridad baja', 1, 1),
 ('MEDIA', 'Prioridad media', 2, 1),
 ('ALTA', 'Prioridad alta', 3, 1),
 ('URGENTE', 'Urgente', 4, 1);
