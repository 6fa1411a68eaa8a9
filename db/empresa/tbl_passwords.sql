-- Controlled actions: Controlar=1 (with a Password set) makes the action ask for a supervisor PIN
-- (AutorizacionService.Requiere; switched in frmAccionesControladas).
CREATE TABLE tbl_passwords (
  Tipo VARCHAR(30) NOT NULL,
  Controlar TINYINT NOT NULL DEFAULT 0,
  Password VARCHAR(100) NULL,
  PRIMARY KEY (Tipo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
