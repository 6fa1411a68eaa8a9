-- The machine that runs the local API and the print queue (one active row).
CREATE TABLE tbl_servidor_impresion (
  equipo VARCHAR(80) NOT NULL,
  activo TINYINT(1) NOT NULL DEFAULT 0,
  puerto INT NOT NULL DEFAULT 8787,
  ip_lan VARCHAR(45) NULL,
  url_externa VARCHAR(255) NULL,
  ultimo_latido DATETIME NULL,
  actualizado DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP,
  PRIMARY KEY (equipo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
