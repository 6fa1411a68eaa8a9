-- Per-user switches. 'admin' and 'Usuario' are the templates Usuario copies to a new user
-- (administrator or plain user): sales panel, POS invoicing and the admin panel.
INSERT INTO tbl_controlaccess (id, id_user, Permiso) VALUES
 ('panVentas', 'admin', 1), ('FacturarPOS', 'admin', 1), ('panAdmin', 'admin', 1),
 ('panVentas', 'Usuario', 1), ('FacturarPOS', 'Usuario', 1), ('panAdmin', 'Usuario', 0);
