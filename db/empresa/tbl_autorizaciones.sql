-- Authorization requests of an order's lines (price cuts, gifts, voiding), local or through the web.
CREATE TABLE tbl_autorizaciones (
  Serie INT NOT NULL,
  Pedido INT NOT NULL,
  Sec INT NOT NULL,
  id INT NULL,
  tipo VARCHAR(30) NULL,
  via VARCHAR(10) NULL,
  Estado VARCHAR(20) NOT NULL DEFAULT 'Pendiente',
  Comentario VARCHAR(500) NULL,
  Cantidad DECIMAL(18,4) NOT NULL DEFAULT 0,
  Precio DECIMAL(18,5) NOT NULL DEFAULT 0,
  solicitante VARCHAR(50) NULL,
  autorizado VARCHAR(50) NULL,
  fechahora DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  fecha_resolucion DATETIME NULL,
  PRIMARY KEY (Serie, Pedido, Sec)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
