-- Production lots: a recipe produced (cant_producida, into id_almacen_destino, taking the inputs
-- from the same warehouse). estado 0 = registered, 1 = executed (sp_ejecutar_produccion: inputs out,
-- finished item in), 9 = voided (sp_anular_produccion). The close (sp_cerrar_produccion) records
-- what was really produced and consumed, and the valued waste.
CREATE TABLE tbl_producciones (
  id INT NOT NULL AUTO_INCREMENT,
  id_receta INT NOT NULL,
  fecha DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  lote VARCHAR(60) NULL,
  cant_producida DECIMAL(18,5) NOT NULL DEFAULT 0,
  cant_producida_real DECIMAL(18,5) NULL,
  id_almacen_destino INT NOT NULL,
  id_usuario VARCHAR(60) NULL,
  estado TINYINT NOT NULL DEFAULT 0,
  costo_total_real DECIMAL(18,5) NOT NULL DEFAULT 0,
  costo_unit_real DECIMAL(18,6) NOT NULL DEFAULT 0,
  costo_merma_total DECIMAL(18,5) NOT NULL DEFAULT 0,
  id_motivo_merma_term INT NULL,
  voucher_salida INT NULL,
  voucher_ingreso INT NULL,
  fecha_cierre DATETIME NULL,
  usuario_cierre VARCHAR(60) NULL,
  fecha_anulacion DATETIME NULL,
  usuario_anulacion VARCHAR(60) NULL,
  motivo_anulacion VARCHAR(255) NULL,
  PRIMARY KEY (id),
  KEY ix_producciones_receta (id_receta)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
