-- Per-company key/value extensions (e.g. CERT_VENCE).
CREATE TABLE tbl_extensiones_empresa (
  id VARCHAR(20) NOT NULL,
  Extension VARCHAR(60) NOT NULL,
  Contenido TEXT NULL,
  PRIMARY KEY (id, Extension)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
