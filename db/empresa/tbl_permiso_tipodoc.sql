-- Document types a seller may issue (frmPermisosVenta); a seller with no rows may use all.
CREATE TABLE tbl_permiso_tipodoc (
  id_vendedor VARCHAR(50) NOT NULL,
  tipdoc VARCHAR(2) NOT NULL,
  PRIMARY KEY (id_vendedor, tipdoc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
