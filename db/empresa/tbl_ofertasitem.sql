-- Items attached to an offer (the gift or bundled items).
CREATE TABLE tbl_ofertasitem (
  id_pad INT NOT NULL,
  cod VARCHAR(30) NOT NULL,
  Cantidad DECIMAL(18,4) NOT NULL DEFAULT 0,
  Precio DECIMAL(18,4) NOT NULL DEFAULT 0,
  KEY ix_ofertasitem_pad (id_pad)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
