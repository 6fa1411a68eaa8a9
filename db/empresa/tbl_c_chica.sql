-- Movements of an expense cash box (idcajah): tipo G = in, E = out; importe and entregado in cents.
CREATE TABLE tbl_c_chica (
  idcajah INT NOT NULL,
  sec INT NOT NULL,
  tipo CHAR(1) NOT NULL,
  concepto VARCHAR(250) NULL,
  codigo VARCHAR(10) NULL,
  importe DECIMAL(14,2) NOT NULL DEFAULT 0,
  serie VARCHAR(20) NULL,
  iddocumento INT NULL,
  idasignacion INT NULL,
  fecha DATETIME NOT NULL,
  usuario VARCHAR(50) NULL,
  entregado DECIMAL(14,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (idcajah, sec)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
