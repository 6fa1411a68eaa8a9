-- Inputs a production lot consumed: the theoretical quantity (with planned waste) and its unit
-- cost when executed; at the close, the real quantity, the waste (real - theoretical), its value
-- and its reason (tbl_merma_motivos).
CREATE TABLE tbl_producciones_detalle (
  id_produccion INT NOT NULL,
  sec INT NOT NULL,
  id_insumo VARCHAR(30) NOT NULL,
  cantidad_consumida DECIMAL(18,5) NOT NULL DEFAULT 0,
  costo_unit_snapshot DECIMAL(18,6) NOT NULL DEFAULT 0,
  cantidad_consumida_real DECIMAL(18,5) NULL,
  merma_real DECIMAL(18,5) NULL,
  costo_merma DECIMAL(18,5) NULL,
  id_motivo_merma INT NULL,
  sustento VARCHAR(255) NULL,
  PRIMARY KEY (id_produccion, sec)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
