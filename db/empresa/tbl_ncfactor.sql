-- Share (0-1) of a base document (tdo/serieo/correlativoo) that each credit note has credited.
CREATE TABLE tbl_ncfactor (
  td VARCHAR(2) NOT NULL,
  serie INT NOT NULL,
  correlativo INT NOT NULL,
  tdo VARCHAR(2) NOT NULL,
  serieo INT NOT NULL,
  correlativoo INT NOT NULL,
  factor DECIMAL(12,8) NOT NULL DEFAULT 0,
  PRIMARY KEY (td, serie, correlativo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
