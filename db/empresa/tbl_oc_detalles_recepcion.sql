-- Lines of a reception, each tied to its purchase-order line (tbl_oc_detalles.id_detalle).
CREATE TABLE tbl_oc_detalles_recepcion (
  id_detalle_recepcion INT NOT NULL AUTO_INCREMENT,
  id_recepcion INT NOT NULL,
  id_detalle_oc INT NOT NULL,
  cantidad_solicitada DECIMAL(18,4) NOT NULL DEFAULT 0,
  cantidad_recibida DECIMAL(18,4) NOT NULL DEFAULT 0,
  cantidad_rechazada DECIMAL(18,4) NOT NULL DEFAULT 0,
  precio_unitario DECIMAL(18,6) NULL,
  lote VARCHAR(50) NULL,
  fecha_caducidad DATETIME NULL,
  condiciones_entrega VARCHAR(20) NULL,
  observaciones VARCHAR(255) NULL,
  PRIMARY KEY (id_detalle_recepcion),
  KEY ix_recd_rec (id_recepcion),
  KEY ix_recd_oc (id_detalle_oc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
