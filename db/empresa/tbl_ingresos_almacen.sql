-- Warehouse entries without a purchase order (frmIngresoAlmacen); sp_confirmar_ingreso_almacen
-- posts them as an entry voucher (Voucher) and marks them estado=1.
CREATE TABLE tbl_ingresos_almacen (
  id INT NOT NULL AUTO_INCREMENT,
  tipo_origen VARCHAR(20) NOT NULL,
  id_proveedor VARCHAR(20) NULL,
  nombre_proveedor VARCHAR(250) NULL,
  tipo_comprobante VARCHAR(2) NULL,
  serie_comprobante VARCHAR(10) NULL,
  numero_comprobante VARCHAR(20) NULL,
  fecha_comprobante DATE NULL,
  responsable_compra VARCHAR(100) NULL,
  monto_total DECIMAL(18,4) NOT NULL DEFAULT 0,
  id_almacen INT NOT NULL,
  id_usuario_recepcion VARCHAR(50) NULL,
  con_sustento_tributario TINYINT NOT NULL DEFAULT 0,
  pagado_con VARCHAR(30) NULL,
  estado TINYINT NOT NULL DEFAULT 0,
  id_cajachica INT NULL,
  id_cajachica_fila INT NULL,
  Voucher INT NULL,
  fecha_registro DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
