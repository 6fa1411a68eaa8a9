-- States a table can be in (tbl_mesas.Estado).
CREATE TABLE tbl_mesasestado (
  id INT NOT NULL,
  Estado VARCHAR(40) NOT NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
