-- Lines of a downloaded purchase document (tbl_documentos_compra_monitor.id).
CREATE TABLE tbl_documentos_compra_detalle (
  id INT NOT NULL AUTO_INCREMENT,
  id_documento INT NOT NULL,
  item INT NOT NULL DEFAULT 0,
  codigo_producto VARCHAR(50) NULL,
  codigo_sunat VARCHAR(20) NULL,
  descripcion VARCHAR(500) NULL,
  unidad_medida VARCHAR(10) NULL,
  cantidad DECIMAL(18,4) NULL,
  precio_unitario DECIMAL(18,6) NULL,
  valor_unitario DECIMAL(18,6) NULL,
  subtotal DECIMAL(18,2) NULL,
  igv_item DECIMAL(18,2) NULL,
  isc_item DECIMAL(18,2) NULL,
  icbper_item DECIMAL(18,2) NULL,
  total_item DECIMAL(18,2) NULL,
  tipo_afectacion_igv VARCHAR(2) NULL,
  PRIMARY KEY (id),
  KEY ix_dcd_doc (id_documento)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
