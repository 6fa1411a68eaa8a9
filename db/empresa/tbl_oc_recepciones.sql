-- Goods receptions against a purchase order (frmEditarRecepcion, frmSeleccionarOC, PdfRecepcionDoc).
-- Changing estado_recepcion fires tg_recepcion_contabilizada (routines/), which moves the stock.
CREATE TABLE tbl_oc_recepciones (
  id_recepcion INT NOT NULL AUTO_INCREMENT,
  id_oc INT NOT NULL,
  numero_recepcion VARCHAR(30) NOT NULL,
  fecha_recepcion DATETIME NOT NULL,
  tipo_recepcion VARCHAR(20) NOT NULL DEFAULT 'PARCIAL',
  estado_recepcion VARCHAR(20) NOT NULL DEFAULT 'BORRADOR',
  observaciones TEXT NULL,
  usuario_recepcion VARCHAR(50) NULL,
  almacen_destino VARCHAR(100) NULL,
  id_almacen_destino INT NULL,
  numero_factura VARCHAR(40) NULL,
  fecha_factura DATETIME NULL,
  tipo_cambio DECIMAL(12,4) NULL,
  fecha_creacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  fecha_verificacion DATETIME NULL,
  usuario_verificacion VARCHAR(50) NULL,
  PRIMARY KEY (id_recepcion),
  KEY ix_rec_oc (id_oc),
  KEY ix_rec_numero (numero_recepcion)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
