-- Payment terms (1, 3, 11 are cash terms; 3 = free transfer). id_tipmov is the transfer reason
-- (SUNAT catalogue 20) a dispatch guide of a sale on these terms carries. Dias: days from issue to
-- the due date (tbl_ventah.FechaVenc) of a document on these terms.
CREATE TABLE tbl_condpago (
  id INT NOT NULL,
  Descripcion VARCHAR(100) NULL,
  estado TINYINT NOT NULL DEFAULT 1,
  cuentasxpagar TINYINT NOT NULL DEFAULT 0,
  id_tipmov VARCHAR(2) NOT NULL DEFAULT '01',
  Dias INT NOT NULL DEFAULT 0,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
