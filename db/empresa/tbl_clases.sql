-- Movement classes of the inventory vouchers.
CREATE TABLE tbl_clases (
  id INT NOT NULL,
  Descripcion VARCHAR(20) NOT NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
