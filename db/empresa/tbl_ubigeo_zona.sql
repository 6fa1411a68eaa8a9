-- Delivery zones: one row per ubigeo, with the zone (id, Zona) it belongs to. A zone spans
-- several ubigeos, so id repeats.
CREATE TABLE tbl_ubigeo_zona (
  id INT NOT NULL,
  Zona VARCHAR(100) NOT NULL,
  id_ubigeo VARCHAR(6) NOT NULL,
  PRIMARY KEY (id_ubigeo),
  KEY ix_zona (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
