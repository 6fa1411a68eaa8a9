-- States of a physical count session.
CREATE TABLE tbl_tomainventas (
  Id INT NOT NULL,
  estado VARCHAR(40) NOT NULL,
  PRIMARY KEY (Id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
