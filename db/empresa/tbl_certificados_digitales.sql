-- Signing certificates (.p12) of the company, content kept encrypted; the active one (estado=1) signs.
CREATE TABLE tbl_certificados_digitales (
  id INT NOT NULL AUTO_INCREMENT,
  ruc_empresa VARCHAR(20) NULL,
  nombre VARCHAR(200) NULL,
  contenido LONGBLOB NULL,
  clave_cifrada VARBINARY(500) NULL,
  fecha_emision DATETIME NULL,
  fecha_vencimiento DATETIME NULL,
  huella VARCHAR(100) NULL,
  estado TINYINT NOT NULL DEFAULT 0,
  usuario_carga VARCHAR(50) NULL,
  fecha_carga DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
