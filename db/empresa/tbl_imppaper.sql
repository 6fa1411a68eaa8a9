-- Paper sizes a printer row (tbl_imprinters.Papel) uses, with the copies and the font size the prints take.
-- Papers 1 and 4 are the narrow tickets (384 dots), the others the standard width.
CREATE TABLE tbl_imppaper (
  id INT NOT NULL,
  Descripcion VARCHAR(100) NULL,
  Copias INT NOT NULL DEFAULT 1,
  Fuente INT NOT NULL DEFAULT 6,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
