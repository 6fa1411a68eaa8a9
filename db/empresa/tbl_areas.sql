-- Areas of the restaurant. tipo 1 = room or channel (a tab of tables at the point of sale,
-- es_delivery marks the delivery channel); tipo 2 = preparation station (kitchen, bar...) whose
-- comandas go to its printer, to the kitchen monitor or both (destino IMPRESORA/MONITOR/AMBAS),
-- marked late after minutos_alerta. pin is the SHA-256 hex of the station PIN (ComandasService).
CREATE TABLE tbl_areas (
  id INT NOT NULL AUTO_INCREMENT,
  Descripcion VARCHAR(60) NOT NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  tipo INT NOT NULL DEFAULT 1,
  impresora VARCHAR(200) NULL,
  color VARCHAR(9) NULL,
  icono_prefix VARCHAR(10) NULL,
  orden INT NULL,
  activo TINYINT NOT NULL DEFAULT 1,
  destino VARCHAR(10) NOT NULL DEFAULT 'IMPRESORA',
  minutos_alerta INT NOT NULL DEFAULT 10,
  pin VARCHAR(64) NULL,
  es_delivery TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
