-- Import costing sheets (Importaciones). The form reads the columns by position: 0 id,
-- 1 id_proveedor, 2 id_pais, 3 BL, 4 Referencia1, 5 Referencia2, 6 Tc, 7 FOB_ME, 8 Gas_ME,
-- 9 Gas_MN, 10 Costo, 11 Sunat. id_almacen/ClaseMov/Voucher: the entry voucher it costs.
CREATE TABLE tbl_impoitemsh (
  id INT NOT NULL,
  id_proveedor VARCHAR(20) NULL,
  id_pais INT NOT NULL DEFAULT 604,
  BL VARCHAR(50) NULL,
  Referencia1 VARCHAR(100) NULL,
  Referencia2 VARCHAR(100) NULL,
  Tc DECIMAL(10,4) NOT NULL DEFAULT 1,
  FOB_ME DECIMAL(18,4) NOT NULL DEFAULT 0,
  Gas_ME DECIMAL(18,4) NOT NULL DEFAULT 0,
  Gas_MN DECIMAL(18,4) NOT NULL DEFAULT 0,
  Costo DECIMAL(18,4) NOT NULL DEFAULT 0,
  Sunat DECIMAL(18,4) NOT NULL DEFAULT 0,
  id_almacen INT NULL,
  ClaseMov VARCHAR(10) NULL,
  Voucher INT NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
