-- Payments applied to a purchase document (tbl_compras_cabecera.id).
CREATE TABLE tbl_compras_pago (
  id INT NOT NULL AUTO_INCREMENT,
  id_compra INT NOT NULL,
  fecha_pago DATE NULL,
  monto DECIMAL(18,2) NOT NULL DEFAULT 0,
  tipo_pago VARCHAR(30) NULL,
  id_cuenta_bancaria VARCHAR(40) NULL,
  referencia VARCHAR(100) NULL,
  id_cajachica INT NULL,
  id_cajachica_fila INT NULL,
  usuario VARCHAR(50) NULL,
  PRIMARY KEY (id),
  KEY ix_cpago_compra (id_compra)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
