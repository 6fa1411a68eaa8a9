-- Reasons of production waste; categoria NORMAL (expected) or DESMEDRO (loss).
CREATE TABLE tbl_merma_motivos (
  id INT NOT NULL AUTO_INCREMENT,
  nombre VARCHAR(80) NOT NULL,
  categoria VARCHAR(20) NOT NULL DEFAULT 'NORMAL',
  orden INT NOT NULL DEFAULT 0,
  activo TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
