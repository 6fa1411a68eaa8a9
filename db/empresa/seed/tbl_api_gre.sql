-- SUNAT GRE API: guides go to the local stand-in stubs/SunatGre (127.0.0.1:18094); production puts
-- https://api-cpe.sunat.gob.pe/v1/contribuyente/gem/comprobantes/ and the company's credentials here.
INSERT INTO tbl_api_gre (id, clientId, clientSecret, usersunat, passunat, urlbase) VALUES
 (1, 'cliente-local', 'secreto-local', 'USUARIO1', 'clave1', 'http://127.0.0.1:18094/v1/contribuyente/gem/comprobantes/');
