-- Card promotions applied to an order (ValidarTarjeta): the offer, its type and factor, and the card.
CREATE TABLE tbl_cardpromo (
  serie INT NOT NULL,
  pedido INT NOT NULL,
  id_oferta INT NOT NULL DEFAULT 0,
  tipo INT NOT NULL DEFAULT 0,
  factor DECIMAL(10,4) NOT NULL DEFAULT 0,
  Bin VARCHAR(20) NOT NULL,
  Brand VARCHAR(50) NULL,
  BANCO VARCHAR(150) NULL,
  PRIMARY KEY (serie, pedido, Bin, id_oferta)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
