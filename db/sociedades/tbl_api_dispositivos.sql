-- Tablets allowed on the local API, identified by token.
CREATE TABLE tbl_api_dispositivos (
  token VARCHAR(64) NOT NULL,
  nombre VARCHAR(100) NULL,
  id_empresa VARCHAR(20) NOT NULL,
  id_terminal INT NULL,
  modo VARCHAR(20) NULL,
  activo TINYINT NOT NULL DEFAULT 1,
  creado_por VARCHAR(50) NULL,
  creado DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  ultimo_uso DATETIME NULL,
  ultimo_ip VARCHAR(45) NULL,
  ultima_actividad VARCHAR(200) NULL,
  orden VARCHAR(20) NULL,
  orden_fecha DATETIME NULL,
  PRIMARY KEY (token)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;
