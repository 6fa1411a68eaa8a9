-- Identity document types (SUNAT catalogue 06): 0 other, 1 DNI, 4 foreign ID card, 6 RUC, 7 passport.
CREATE TABLE tbl_tipdoc (
  id INT NOT NULL,
  Descripcion VARCHAR(60) NOT NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
