CREATE TABLE tbl_oc_incoterms (
  id_incoterm INT NOT NULL AUTO_INCREMENT,
  codigo_incoterm VARCHAR(10) NOT NULL,
  descripcion VARCHAR(150) NULL,
  activo TINYINT(1) NOT NULL DEFAULT 1,
  PRIMARY KEY (id_incoterm)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
