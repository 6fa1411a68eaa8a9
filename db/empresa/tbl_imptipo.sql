-- Printer kinds offered for a series (Terminal: tbl_imprinters.Tipo).
CREATE TABLE tbl_imptipo (
  id INT NOT NULL,
  Descripcion VARCHAR(100) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
