-- Payment methods and cash-register expense kinds. grupo 0 = money in (1 = cash), grupo 1 = expenses;
-- comporta is the sign a method gives its amounts in the cash reports (1 in, -1 out).
CREATE TABLE tbl_metodos (
  id INT NOT NULL AUTO_INCREMENT,
  descripcion VARCHAR(100) NOT NULL,
  grupo TINYINT NOT NULL DEFAULT 0,
  Estado TINYINT NOT NULL DEFAULT 1,
  comporta INT NOT NULL DEFAULT 0,
  imagen LONGBLOB NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
