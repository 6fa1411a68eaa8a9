-- Legacy per-user switches (panels, AUT_* authorizations, preferences): id = switch, Permiso 1/0.
CREATE TABLE tbl_controlaccess (
  id VARCHAR(60) NOT NULL,
  id_user VARCHAR(50) NOT NULL,
  Permiso INT NOT NULL DEFAULT 0,
  PRIMARY KEY (id, id_user)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
