CREATE TABLE tbl_oc_estados_flujo (
  id INT NOT NULL AUTO_INCREMENT,
  estado VARCHAR(30) NOT NULL,
  tipo_compra VARCHAR(20) NOT NULL DEFAULT 'AMBOS',
  orden_flujo INT NOT NULL DEFAULT 0,
  permite_edicion TINYINT(1) NULL,
  requiere_aprobacion TINYINT(1) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
