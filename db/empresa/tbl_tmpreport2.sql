-- Work table of the sales register's monthly mode (RegistrodeVentas, dtModo 3): units sold per item
-- and month, refilled by sp_reporteunidadesvendidaspormes for the range asked and then listed.
CREATE TABLE tbl_tmpreport2 (
  Mes VARCHAR(7) NOT NULL,
  id_articulo VARCHAR(30) NOT NULL,
  descripcion VARCHAR(250) NULL,
  umedida VARCHAR(20) NULL,
  Unidades DECIMAL(14,3) NOT NULL DEFAULT 0,
  Venta DECIMAL(14,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (Mes, id_articulo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
