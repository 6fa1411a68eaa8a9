-- The WhatsApp notice API and its CRM (AvisoWhatsApp, WhatsAppApiCliente): the local stand-in
-- stubs/WhatsAppApi (127.0.0.1:18096) and its keys.
INSERT INTO tbl_config_apis_externas (clave, valor) VALUES
 ('wa_aviso_modo', 'api'),
 ('wa_aviso_url', 'http://127.0.0.1:18096/api/avisos'),
 ('wa_aviso_clave', 'clave-avisos-local'),
 ('wa_chats_url', 'http://127.0.0.1:18096/crm-app/api/chats.php'),
 ('wa_chats_clave', 'clave-chats-local'),
 ('wa_crm_url', 'http://127.0.0.1:18096/crm-app/admin/crm_bandeja.php');
