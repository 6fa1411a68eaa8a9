-- Receivables: one row per credit sales document (sp_Cuentasxcobrar). Abono and Saldo follow the
-- collections in tbl_cuentasxcobrard (triggers trg_cxcd_*). Estado 9 = customer blocked for overdue documents.
CREATE TABLE tbl_cuentasxcobrarh (
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  tipdoc VARCHAR(2) NOT NULL,
  id_cliente VARCHAR(20) NOT NULL,
  FechaHora DATETIME NULL,
  Vence DATE NULL,
  id_condpago INT NULL,
  Moneda INT NOT NULL DEFAULT 1,
  id_vendedor VARCHAR(20) NULL,
  Total DECIMAL(14,2) NOT NULL DEFAULT 0,
  Abono DECIMAL(14,2) NOT NULL DEFAULT 0,
  Saldo DECIMAL(14,2) NOT NULL DEFAULT 0,
  Estado INT NOT NULL DEFAULT 0,
  PRIMARY KEY (tipdoc, id_terminal, id_venta),
  KEY ix_cxc_cliente (id_cliente, Estado)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
