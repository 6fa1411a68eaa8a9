-- Work table of the cash-closing chart: one row per series (VBruta, VNeta, Gastos) and month.
CREATE TABLE tbl_tempbr (
  Tipo VARCHAR(10) NOT NULL,
  Ejercicio INT NULL,
  Periodo VARCHAR(20) NULL,
  Venta DECIMAL(16,2) NULL,
  MesNum VARCHAR(7) NULL
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
