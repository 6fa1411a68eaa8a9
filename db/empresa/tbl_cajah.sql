-- Cash register sessions: one row per opening of a series' register (caja); Estado 0 open, 1 closed.
-- Total follows the movements in tbl_cajad (trigger trg_cajad_*); the three arqueo columns hold the
-- blind count (ArqueoCaja) and what the system expected at closing (trigger trg_cajah_bu).
CREATE TABLE tbl_cajah (
  id INT NOT NULL AUTO_INCREMENT,
  serie INT NOT NULL,
  Usuario VARCHAR(50) NULL,
  AbiertoPor VARCHAR(50) NULL,
  Fecha DATE NOT NULL,
  Horaa TIME NOT NULL,
  FechaHorac DATETIME NULL,
  Total DECIMAL(14,2) NOT NULL DEFAULT 0,
  Estado INT NOT NULL DEFAULT 0,
  EfectivoDeclarado DECIMAL(14,2) NULL,
  EfectivoEsperado DECIMAL(14,2) NULL,
  DiferenciaArqueo DECIMAL(14,2) NULL,
  PRIMARY KEY (id),
  KEY ix_cajah_serie (serie, Estado),
  KEY ix_cajah_fecha (Fecha)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
