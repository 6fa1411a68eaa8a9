-- Payment terms a customer has been given.
CREATE TABLE tbl_cliconpago (
  RUC VARCHAR(20) NOT NULL,
  id_conpag INT NOT NULL,
  PRIMARY KEY (RUC, id_conpag)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
