-- Lines of an offer: items (or item|weekday), brands or payment cards with quantity and price.
CREATE TABLE tbl_ofertasd (
  id_padre INT NOT NULL,
  id_articulo VARCHAR(40) NOT NULL,
  Cantidad DECIMAL(18,4) NOT NULL DEFAULT 0,
  Precio DECIMAL(18,4) NOT NULL DEFAULT 0,
  KEY ix_ofertasd_padre (id_padre)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
