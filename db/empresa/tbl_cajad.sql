-- Movements of a cash register session (tbl_cajah.id), numbered by sec. id_tipmov 0 = money in,
-- 1 = money out (stored negative); Tipo AP = opening, 01/03/07/08 = documents, 50 = order, CC = to petty cash.
CREATE TABLE tbl_cajad (
  id INT NOT NULL,
  sec INT NOT NULL,
  id_tipmov TINYINT NOT NULL DEFAULT 0,
  Tipo VARCHAR(5) NULL,
  Serie VARCHAR(20) NULL,
  Documento VARCHAR(20) NULL,
  Monto DECIMAL(14,2) NOT NULL DEFAULT 0,
  id_medio INT NOT NULL DEFAULT 1,
  Referencia VARCHAR(250) NULL,
  flag VARCHAR(5) NULL,
  usuario_creacion VARCHAR(80) NULL,
  fecha_creacion DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (id, sec),
  KEY ix_cajad_medio (id_medio)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
