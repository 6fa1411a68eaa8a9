-- Import expense concepts.
CREATE TABLE tbl_conimportacion (
  id INT NOT NULL,
  descripcion VARCHAR(100) NOT NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
