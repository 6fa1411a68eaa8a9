-- Log of the files sent to SUNAT (id = file name without extension) and the answer got.
CREATE TABLE tbl_logsunat (
  id VARCHAR(60) NOT NULL,
  Evento VARCHAR(100) NULL,
  caja VARCHAR(40) NULL,
  code VARCHAR(10) NULL,
  Descripcion VARCHAR(500) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
