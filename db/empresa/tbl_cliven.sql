-- Salesperson assigned to a customer.
CREATE TABLE tbl_cliven (
  ruc VARCHAR(20) NOT NULL,
  id_vendedor VARCHAR(20) NULL,
  PRIMARY KEY (ruc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
