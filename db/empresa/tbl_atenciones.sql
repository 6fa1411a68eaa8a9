-- The printer of each preparation area on each PC (Impresoras, "Configurar comandas").
CREATE TABLE tbl_atenciones (
  id_Atencion INT NOT NULL,
  pc VARCHAR(100) NOT NULL,
  Impresora VARCHAR(250) NULL,
  PRIMARY KEY (id_Atencion, pc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
