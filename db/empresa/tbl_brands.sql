-- Card brands an offer can be tied to (Promocion); tipo 1 = card brand, 2 = store coupon
-- (the two lists of ValidarTarjeta).
CREATE TABLE tbl_brands (
  ID INT NOT NULL,
  BRAND VARCHAR(60) NOT NULL,
  tipo INT NOT NULL DEFAULT 1,
  PRIMARY KEY (ID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
