-- Controlled actions: whether each action type needs a supervisor's password, and that password.
CREATE TABLE tbl_passwords (
  Tipo VARCHAR(30) NOT NULL,
  Controlar TINYINT NOT NULL DEFAULT 0,
  Password VARCHAR(100) NULL,
  PRIMARY KEY (Tipo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
