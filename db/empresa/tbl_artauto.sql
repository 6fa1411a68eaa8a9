-- Counter for generated item codes (Articulo "autogenerar"): the code is the new row's id.
CREATE TABLE tbl_artauto (
  id INT NOT NULL AUTO_INCREMENT,
  Sec DATETIME NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB AUTO_INCREMENT=100001 DEFAULT CHARSET=utf8mb4;
