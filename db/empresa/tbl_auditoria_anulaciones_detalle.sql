-- Lines of a cancelled document, copied as they were (tbl_auditoria_anulaciones.id_aud).
CREATE TABLE tbl_auditoria_anulaciones_detalle (
  id_aud BIGINT NOT NULL,
  sec INT NOT NULL,
  id_articulo VARCHAR(50) NULL,
  descripcion VARCHAR(250) NULL,
  cantidad DECIMAL(18,6) NULL,
  precio DECIMAL(18,6) NULL,
  total DECIMAL(18,6) NULL,
  PRIMARY KEY (id_aud, sec)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
