CREATE TABLE tbl_oc_tipos_compra (
  codigo VARCHAR(20) NOT NULL,
  descripcion VARCHAR(100) NULL,
  activo TINYINT(1) NOT NULL DEFAULT 1,
  PRIMARY KEY (codigo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
