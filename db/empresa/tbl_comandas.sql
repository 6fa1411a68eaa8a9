-- Kitchen orders (comandas): one per order and preparation station each time something is sent,
-- numbered per terminal and day. estado: ENVIADA, EN_PREPARACION, LISTA, ENTREGADA or ANULADA;
-- destino copies the station's at sending time. enviada_por/terminal_envio: who sent it and from
-- which PC (or 'APK').
CREATE TABLE tbl_comandas (
  id INT NOT NULL AUTO_INCREMENT,
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  id_area INT NOT NULL,
  numero INT NOT NULL DEFAULT 0,
  fecha DATE NOT NULL,
  destino VARCHAR(10) NOT NULL DEFAULT 'IMPRESORA',
  estado VARCHAR(20) NOT NULL DEFAULT 'ENVIADA',
  minutos_alerta INT NOT NULL DEFAULT 10,
  mesa VARCHAR(120) NULL,
  mozo VARCHAR(150) NULL,
  enviada_por VARCHAR(60) NULL,
  terminal_envio VARCHAR(60) NULL,
  impresa TINYINT NOT NULL DEFAULT 0,
  creada_en DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  actualizada_en DATETIME NULL,
  actualizada_por VARCHAR(60) NULL,
  PRIMARY KEY (id),
  KEY ix_comandas_pedido (id_terminal, id_venta),
  KEY ix_comandas_dia (fecha, estado)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
