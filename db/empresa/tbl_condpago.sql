-- Payment terms (1, 3, 11 are cash terms; 3 = free transfer).
CREATE TABLE tbl_condpago (
  id INT NOT NULL,
  Descripcion VARCHAR(100) NULL,
  estado TINYINT NOT NULL DEFAULT 1,
  cuentasxpagar TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
