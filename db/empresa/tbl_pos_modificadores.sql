-- Options of a modifier group, with the extra price they add.
CREATE TABLE tbl_pos_modificadores (
  id INT NOT NULL AUTO_INCREMENT,
  id_grupo INT NULL,
  nombre VARCHAR(60) NOT NULL,
  orden INT NULL,
  precio_extra DECIMAL(14,4) NOT NULL DEFAULT 0,
  activo TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id),
  KEY ix_pos_modificadores_grupo (id_grupo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
