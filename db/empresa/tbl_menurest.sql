-- Items offered on the touch point of sale, each with the preparation area (atención) it goes to.
CREATE TABLE tbl_menurest (
  id_Articulo VARCHAR(30) NOT NULL,
  id_Atencion INT NOT NULL DEFAULT 0,
  PRIMARY KEY (id_Articulo, id_Atencion)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
