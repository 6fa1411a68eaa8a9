-- Series (tbl_terminales id + tipdoc) a user works with.
CREATE TABLE tbl_usuterminal (
  id_usuario VARCHAR(50) NOT NULL,
  id_terminal INT NOT NULL,
  tipdoc VARCHAR(2) NOT NULL,
  PRIMARY KEY (id_usuario, id_terminal, tipdoc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
