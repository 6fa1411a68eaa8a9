-- Drivers (Tipo: 1 own staff, 2 third party); Identificacion is the ID document number.
CREATE TABLE tbl_transportistas (
  id INT NOT NULL AUTO_INCREMENT,
  Nombres VARCHAR(100) NOT NULL,
  Apellidos VARCHAR(100) NULL,
  Titulo VARCHAR(50) NULL,
  Licencia VARCHAR(20) NULL,
  Identificacion VARCHAR(15) NULL,
  Tipo VARCHAR(2) NULL,
  email VARCHAR(200) NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
