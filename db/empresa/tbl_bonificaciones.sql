-- Gift items an item carries on a price list (flag 0: added with it; flag 1: offered to choose).
CREATE TABLE tbl_bonificaciones (
  id_lp INT NOT NULL,
  cod_padre VARCHAR(30) NOT NULL,
  cod_bonif VARCHAR(30) NOT NULL,
  Cantidad DECIMAL(18,4) NOT NULL DEFAULT 1,
  Precio DECIMAL(18,5) NOT NULL DEFAULT 0,
  flag TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (id_lp, cod_padre, cod_bonif)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
