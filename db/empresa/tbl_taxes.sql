-- Tax rates by tax code (id_taxes); the latest row (highest id) of a code is the one in force.
CREATE TABLE tbl_taxes (
  id INT NOT NULL AUTO_INCREMENT,
  id_taxes INT NOT NULL,
  Factor DECIMAL(8,4) NOT NULL DEFAULT 0,
  PRIMARY KEY (id),
  KEY ix_taxes_codigo (id_taxes)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
