-- Issuing bank of a card by the first six digits of its number.
CREATE TABLE tbl_bancobrand (
  id VARCHAR(6) NOT NULL,
  banco VARCHAR(150) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
