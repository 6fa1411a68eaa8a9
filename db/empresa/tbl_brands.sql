-- Card brands an offer can be tied to (Promocion).
CREATE TABLE tbl_brands (
  ID INT NOT NULL,
  BRAND VARCHAR(60) NOT NULL,
  PRIMARY KEY (ID)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
