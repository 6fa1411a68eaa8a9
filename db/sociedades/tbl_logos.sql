-- Company logos (id = tbl_empresas.id).
CREATE TABLE tbl_logos (
  id VARCHAR(20) NOT NULL,
  logo LONGBLOB NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;
