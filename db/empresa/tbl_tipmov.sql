-- Movement types, keyed by (id, Clase): Transferencia asks for a destination warehouse, Reservado
-- types are made only by the program (sales, adjustments, transfers), Guia ones by dispatch
-- guides; ExigeCosto makes the unit cost compulsory on entry and AfectaPromedio lets the entry
-- re-weight the average cost. Sunat is the operation type of SUNAT catalogue 12.
CREATE TABLE tbl_tipmov (
  id INT NOT NULL,
  Clase VARCHAR(10) NOT NULL,
  Descripcion VARCHAR(100) NULL,
  Sunat VARCHAR(2) NULL,
  Transferencia TINYINT NOT NULL DEFAULT 0,
  Reservado TINYINT NOT NULL DEFAULT 0,
  Guia TINYINT NOT NULL DEFAULT 0,
  ExigeCosto TINYINT NOT NULL DEFAULT 0,
  AfectaPromedio TINYINT NOT NULL DEFAULT 1,
  Estado TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id, Clase)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
