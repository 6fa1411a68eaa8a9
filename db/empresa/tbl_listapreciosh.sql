-- Price lists (Precios). Precios.Carga reads the columns by position: 1 Descripcion, 2 id_Moneda,
-- 3 id_master, 5 Desde, 6 Hasta, 7 Estado. id_master=1 marks the master list.
CREATE TABLE tbl_listapreciosh (
  id INT NOT NULL AUTO_INCREMENT,
  Descripcion VARCHAR(100) NULL,
  id_Moneda INT NOT NULL DEFAULT 1,
  id_master TINYINT NOT NULL DEFAULT 0,
  Impuestos TINYINT NOT NULL DEFAULT 1,
  Desde DATE NULL,
  Hasta DATE NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
