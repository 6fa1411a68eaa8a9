-- Log of every cash-drawer opening attempt (after a sale or by hand), successful or not.
CREATE TABLE tbl_gaveta_log (
  id INT NOT NULL AUTO_INCREMENT,
  FechaHora DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  Usuario VARCHAR(80) NULL,
  Terminal VARCHAR(100) NULL,
  Serie INT NULL,
  Motivo VARCHAR(30) NULL,
  Medio VARCHAR(30) NULL,
  Dispositivo VARCHAR(150) NULL,
  Documento VARCHAR(50) NULL,
  Exito TINYINT NOT NULL DEFAULT 0,
  Detalle VARCHAR(250) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
