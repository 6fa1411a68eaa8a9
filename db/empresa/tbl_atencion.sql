-- Preparation areas (atenciones) an item's order ticket goes to. Some code reads the description
-- as Descripcin, so that name is kept as a virtual copy of Descripcion.
CREATE TABLE tbl_atencion (
  id INT NOT NULL,
  Descripcion VARCHAR(60) NULL,
  Descripcin VARCHAR(60) AS (Descripcion) VIRTUAL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
