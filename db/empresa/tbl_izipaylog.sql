-- Card payment vouchers of the card terminal (Izipay ECR) per sales document (comprobante F001-00000001):
-- the 80 mm ticket prints the approved sales (ecr_transaccion 01) from print_data.
CREATE TABLE tbl_izipaylog (
  id INT NOT NULL AUTO_INCREMENT,
  comprobante VARCHAR(20) NOT NULL,
  ecr_transaccion VARCHAR(2) NOT NULL DEFAULT '01',
  approval_code VARCHAR(20) NULL,
  print_data TEXT NULL,
  fecha DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (id),
  KEY ix_comprobante (comprobante)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
