-- Tax indicators of an item (Impuesto); its rate is in tbl_taxes (id_taxes = id). Defecto marks
-- the one offered to new items.
CREATE TABLE tbl_tax (
  id INT NOT NULL AUTO_INCREMENT,
  Descripcion VARCHAR(30) NULL,
  Defecto TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
