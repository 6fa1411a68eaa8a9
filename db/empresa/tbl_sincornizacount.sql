-- How many synchronisations Download ran each day (insert without a column list: fecha, cuenta).
CREATE TABLE tbl_sincornizacount (
  fecha DATE NOT NULL,
  cuenta INT NOT NULL DEFAULT 0,
  PRIMARY KEY (fecha)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
