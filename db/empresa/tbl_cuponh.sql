-- Consumption coupons: courtesy or prepaid (charged to the register at issue), signed with the
-- company's cupon_secret. Estado 0 = valid, 1 = redeemed (on the order in tipdoc/id_terminal/
-- id_venta, for the amount in utilizado), 2 = voided.
CREATE TABLE tbl_cuponh (
  id_cupon VARCHAR(20) NOT NULL,
  id_oferta INT NOT NULL DEFAULT 0,
  tipdoc CHAR(2) NOT NULL DEFAULT '',
  id_terminal INT NOT NULL DEFAULT 0,
  id_venta INT NOT NULL DEFAULT 0,
  Emitido DATE NULL,
  Dias INT NOT NULL DEFAULT 0,
  Desde DATE NULL,
  Hasta DATE NULL,
  Vencimiento DATE NULL,
  Factor DECIMAL(10,4) NOT NULL DEFAULT 0,
  Limite DECIMAL(18,2) NOT NULL DEFAULT 0,
  utilizado DECIMAL(18,2) NOT NULL DEFAULT 0,
  Estado TINYINT NOT NULL DEFAULT 0,
  Origen VARCHAR(15) NOT NULL DEFAULT '',
  firma VARCHAR(64) NULL,
  beneficiario VARCHAR(120) NULL,
  emitido_por VARCHAR(80) NULL,
  id_caja_emision INT NULL,
  redimido_por VARCHAR(80) NULL,
  fecha_redencion DATETIME NULL,
  id_caja_redencion INT NULL,
  PRIMARY KEY (id_cupon)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
