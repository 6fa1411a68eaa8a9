-- One approval level for every purchase order, approved by the company administrator.
INSERT INTO tbl_oc_config_aprobaciones (tipo_compra, monto_minimo, monto_maximo, nivel_aprobacion, rol_aprobador, usuario_aprobador, activo, usuario_creacion)
VALUES ('TODOS', 0, 999999999.99, 1, 'APROBADOR_OC', 'admin', 1, 'sistema');
