CREATE TABLE tbl_productos (
  id_producto INT NOT NULL AUTO_INCREMENT,
  codigo VARCHAR(50) NOT NULL,
  descripcion VARCHAR(255) NOT NULL,
  unidad_medida VARCHAR(20) NULL,
  precio_compra DECIMAL(18,6) NULL,
  iva_porcentaje DECIMAL(6,2) NULL,
  partida_presupuestal VARCHAR(50) NULL,
  activo TINYINT(1) NOT NULL DEFAULT 1,
  PRIMARY KEY (id_producto),
  KEY ix_prod_codigo (codigo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
