-- Lines of a comanda: the order line (secuencia) and how much of it went to the station.
CREATE TABLE tbl_comanda_items (
  id INT NOT NULL AUTO_INCREMENT,
  id_comanda INT NOT NULL,
  secuencia INT NOT NULL,
  id_articulo VARCHAR(30) NULL,
  descripcion VARCHAR(120) NULL,
  cantidad DECIMAL(14,3) NOT NULL DEFAULT 0,
  nota VARCHAR(500) NULL,
  PRIMARY KEY (id),
  KEY ix_comanda_items (id_comanda, secuencia)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
