-- Old purchase register (Compra form).
CREATE TABLE tbl_regcompras (
  id_proveedor VARCHAR(20) NOT NULL,
  tipdoc VARCHAR(2) NOT NULL,
  serie VARCHAR(10) NOT NULL,
  correlativo INT NOT NULL,
  femision DATE NULL,
  fvencimiento DATE NULL,
  subtotal DECIMAL(18,2) NULL,
  igv DECIMAL(18,2) NULL,
  total DECIMAL(18,2) NULL,
  facigv DECIMAL(6,2) NULL,
  tcambio DECIMAL(10,3) NULL,
  PRIMARY KEY (id_proveedor, tipdoc, serie, correlativo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
