-- Exchange rates by currency and date (TipoCambioService); origen is SUNAT, MANUAL or ARRASTRADO.
CREATE TABLE tbl_tc (
  id_moneda INT NOT NULL,
  Fecha DATE NOT NULL,
  Compra DECIMAL(10,4) NOT NULL DEFAULT 0,
  Venta DECIMAL(10,4) NOT NULL DEFAULT 0,
  origen VARCHAR(15) NULL,
  usuario_registro VARCHAR(50) NULL,
  fecha_registro DATETIME NULL,
  PRIMARY KEY (id_moneda, Fecha)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
