-- Expenses of an import costing sheet. Gasto=1 spreads it over the items' cost; Inc=1 marks the
-- customs tax paid to SUNAT. Bruto is the amount in soles.
CREATE TABLE tbl_impoitemsg (
  id INT NOT NULL,
  sec INT NOT NULL,
  id_concepto INT NULL,
  Fecha DATE NULL,
  Gasto TINYINT NOT NULL DEFAULT 1,
  Inc TINYINT NOT NULL DEFAULT 0,
  id_moneda INT NOT NULL DEFAULT 1,
  Tc DECIMAL(10,4) NOT NULL DEFAULT 1,
  tipo VARCHAR(20) NULL,
  documento VARCHAR(30) NULL,
  referencia VARCHAR(100) NULL,
  Monto DECIMAL(18,4) NOT NULL DEFAULT 0,
  Bruto DECIMAL(18,4) AS (Monto * Tc) VIRTUAL,
  comentarios VARCHAR(250) NULL,
  PRIMARY KEY (id, sec)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
