-- Inventory adjustments (frmAjusteInventario): BORRADOR or PENDIENTE until an approver marks
-- them APROBADO (and sp_ejecutar_ajuste posts them as voucher Voucher) or RECHAZADO.
CREATE TABLE tbl_ajustes_inventario (
  id INT NOT NULL AUTO_INCREMENT,
  id_almacen INT NOT NULL,
  clase VARCHAR(10) NOT NULL,
  motivo VARCHAR(30) NULL,
  justificacion VARCHAR(1000) NULL,
  estado VARCHAR(20) NOT NULL DEFAULT 'BORRADOR',
  solicitante VARCHAR(50) NULL,
  fecha_solicitud DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  valor_total DECIMAL(18,4) NOT NULL DEFAULT 0,
  aprobador VARCHAR(50) NULL,
  fecha_aprobacion DATETIME NULL,
  comentario_aprob VARCHAR(500) NULL,
  Voucher INT NULL,
  fecha_ejecucion DATETIME NULL,
  PRIMARY KEY (id),
  KEY ix_ajustes_estado (estado)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
