-- Series (tbl_terminales.id) a seller may issue on (frmPermisosVenta); none = all.
CREATE TABLE tbl_permiso_serie (
  id_vendedor VARCHAR(50) NOT NULL,
  id_terminal INT NOT NULL,
  PRIMARY KEY (id_vendedor, id_terminal)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
