-- Cash handed to a petty-cash box (id_caja). When it came out of a day's cash register, id_cajah,
-- caja_serie and cajad_sec point at that register and its outflow movement in tbl_cajad.
CREATE TABLE tbl_cajachica_asignaciones (
  id INT NOT NULL AUTO_INCREMENT,
  id_caja INT NULL,
  fecha DATETIME NOT NULL,
  monto DECIMAL(18,2) NOT NULL,
  tipo VARCHAR(50) NULL,
  descripcion TEXT NULL,
  usuario VARCHAR(100) NULL,
  saldoPrevio DECIMAL(18,2) NULL,
  saldoPosterior DECIMAL(18,2) NULL,
  id_cajah INT NULL,
  caja_serie INT NULL,
  cajad_sec INT NULL,
  PRIMARY KEY (id),
  KEY idx_fecha (fecha),
  KEY idx_caja (id_caja),
  KEY idx_cajah (id_cajah)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
