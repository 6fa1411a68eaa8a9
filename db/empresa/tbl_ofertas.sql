-- Offers and promotions (Promocion, PromTipo1): tipo is tbl_ofertastipo.id; Codigo the item,
-- brand or offer it applies to; Factor and Unidades the quantity/discount and price fields of the
-- form; SERIE the point of sale (0 = all).
CREATE TABLE tbl_ofertas (
  id INT NOT NULL AUTO_INCREMENT,
  tipo INT NOT NULL DEFAULT 0,
  Codigo VARCHAR(30) NULL,
  Descripcion VARCHAR(250) NULL,
  Factor DECIMAL(18,4) NOT NULL DEFAULT 0,
  Unidades DECIMAL(18,4) NOT NULL DEFAULT 0,
  Desde DATE NULL,
  Hasta DATE NULL,
  HORA TIME NULL,
  SERIE VARCHAR(10) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
