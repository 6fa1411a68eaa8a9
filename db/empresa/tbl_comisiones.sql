-- Commission lines per sold item, written by frmCalcularComisiones (one row per sales line with a commission).
CREATE TABLE tbl_comisiones (
  TipDoc VARCHAR(2) NOT NULL,
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  Secuencia INT NOT NULL,
  id_vendedor VARCHAR(20) NULL,
  FechaComision DATE NOT NULL,
  id_articulo VARCHAR(30) NULL,
  ValorVenta DECIMAL(14,2) NOT NULL DEFAULT 0,
  Porcentaje DECIMAL(10,4) NOT NULL DEFAULT 0,
  Comision DECIMAL(14,2) NOT NULL DEFAULT 0,
  Usuario VARCHAR(50) NULL,
  FechaCalculo DATETIME NULL,
  PRIMARY KEY (TipDoc, id_terminal, id_venta, Secuencia),
  KEY ix_fecha (FechaComision)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
