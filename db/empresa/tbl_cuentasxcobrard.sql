-- Collections applied to receivables: voucher (tbl_cuentaxcobrarv.id) and line sec, the document
-- paid, method tippag (tbl_metodos), bank account cuenta, amount (positive).
CREATE TABLE tbl_cuentasxcobrard (
  voucher INT NOT NULL,
  sec INT NOT NULL,
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  tipdoc VARCHAR(2) NOT NULL,
  fecha DATE NULL,
  tippag INT NULL,
  referencia VARCHAR(150) NULL,
  Monto DECIMAL(14,2) NOT NULL DEFAULT 0,
  otros VARCHAR(250) NULL,
  cuenta VARCHAR(40) NULL,
  PRIMARY KEY (voucher, sec),
  KEY ix_cxcd_doc (tipdoc, id_terminal, id_venta)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
