-- Series (tbl_terminales id + tipdoc) a user works with. Usuario inserts rows without a column
-- list, in this order: user, document type, series.
CREATE TABLE tbl_usuterminal (
  id_usuario VARCHAR(50) NOT NULL,
  tipdoc VARCHAR(2) NOT NULL,
  id_terminal INT NOT NULL,
  PRIMARY KEY (id_usuario, id_terminal, tipdoc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
