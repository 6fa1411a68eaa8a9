-- Company defaults by number (id 1 = default price list).
CREATE TABLE tbl_default (
  id INT NOT NULL,
  Descripcion VARCHAR(100) NULL,
  dato VARCHAR(100) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
