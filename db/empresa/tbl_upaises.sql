-- Countries, for customers with a foreign document ('ND...').
CREATE TABLE tbl_upaises (
  Id VARCHAR(6) NOT NULL,
  Nombre VARCHAR(100) NOT NULL,
  PRIMARY KEY (Id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
