-- Physical count sessions (Tomaconteofisico): Estado follows tbl_tomainventas
-- (1 pending, 2 counting, 3 finished, 4 adjusted, 99 voided).
CREATE TABLE tbl_tomainventah (
  id_inventario INT NOT NULL AUTO_INCREMENT,
  id_zona INT NULL,
  id_almacen INT NULL,
  Fecha DATE NULL,
  Hora TIME NULL,
  Comentario VARCHAR(250) NULL,
  Responsable VARCHAR(100) NULL,
  Estado INT NOT NULL DEFAULT 1,
  PRIMARY KEY (id_inventario)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
