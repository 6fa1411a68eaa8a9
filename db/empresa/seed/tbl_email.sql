INSERT INTO tbl_email (email, tipo, Documentos, Notificaciones, InformeCaja, CajaChica) VALUES
 ('facturacion@empresa.demo', 'EMISOR', 0, 0, 1, 0),
 ('contabilidad@empresa.demo', 'COPIA', 1, 0, 1, 1);
