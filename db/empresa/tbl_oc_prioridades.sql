CREATE TABLE tbl_oc_prioridades (
  codigo VARCHAR(20) NOT NULL,
  descripcion VARCHAR(100) NULL,
  orden INT NOT NULL DEFAULT 0,
  activo TINYINT(1) NOT NULL DEFAULT 1,
  PRIMARY KEY (codigo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
