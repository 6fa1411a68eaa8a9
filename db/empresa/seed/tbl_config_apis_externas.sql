-- Exchange-rate service (SunatHelper): the local stand-in stubs/TipoCambioApi (127.0.0.1:18093).
INSERT INTO tbl_config_apis_externas (clave, valor) VALUES
 ('tipo_cambio_url', 'http://127.0.0.1:18093/v1/tipo-cambio-sunat');
-- The RUC/DNI look-up (RucApiClient) and SUNAT's RUC page (SunatScraper): the local stand-ins
-- stubs/RucApi (127.0.0.1:18092) and stubs/SunatConsultaRuc (127.0.0.1:18095).
INSERT INTO tbl_config_apis_externas (clave, valor) VALUES
 ('apisnetpe_url', 'http://127.0.0.1:18092'),
 ('sunat_consultaruc_url', 'http://127.0.0.1:18095/cl-ti-itmrconsruc/jcrS00Alias');
-- The program's update site (ActualizadorEsquema / OrquestadorEsquema: schema scripts; ActualizadorApp:
-- releases): the local stand-in stubs/ActualizacionesRepo (127.0.0.1:18101).
INSERT INTO tbl_config_apis_externas (clave, valor) VALUES
 ('schema_repo_url', 'http://127.0.0.1:18101/esquema'),
 ('schema_repo_token', ''),
 ('app_update_url', 'http://127.0.0.1:18101/app/version.json');
