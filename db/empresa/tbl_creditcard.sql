-- Cards already identified by their number (BIN): brand, type, level, country, bank and holder.
CREATE TABLE tbl_creditcard (
  BIN VARCHAR(20) NOT NULL,
  titular VARCHAR(150) NULL,
  TAJETA VARCHAR(50) NULL,
  TIPO VARCHAR(30) NULL,
  NIVEL VARCHAR(30) NULL,
  PAIS VARCHAR(60) NULL,
  BANCO VARCHAR(150) NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  Fecha DATETIME NULL,
  PRIMARY KEY (BIN)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
