-- Points the SUNAT REST calls at the local stand-in stubs/SunatApi (127.0.0.1:18091).
INSERT INTO tbl_monitor_sunat_api_gre (id, Descripcion, urlbase, clientId, clientSecret, usersunat, passunat)
VALUES (1, 'SUNAT API (local)', 'http://127.0.0.1:18091/v1/', 'cliente-local', 'secreto-local', 'USUARIO1', 'clave1');
