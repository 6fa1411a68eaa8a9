-- Dispatch guide lines. Column order matters (copied positionally from tbl_pedidod lines).
CREATE TABLE tbl_guiasd (
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  Secuencia INT NOT NULL,
  id_articulo VARCHAR(30) NOT NULL,
  id_tax INT NULL,
  Cantidad DECIMAL(14,3) NOT NULL DEFAULT 0,
  Precio DECIMAL(14,4) NOT NULL DEFAULT 0,
  SubTotal DECIMAL(14,2) NOT NULL DEFAULT 0,
  Impuestos DECIMAL(14,2) NOT NULL DEFAULT 0,
  Total DECIMAL(14,2) NOT NULL DEFAULT 0,
  Venta DECIMAL(14,2) NOT NULL DEFAULT 0,
  Estado INT NOT NULL DEFAULT 1,
  Compromiso DECIMAL(14,3) NOT NULL DEFAULT 0,
  Comentarios VARCHAR(300) NULL,
  PRIMARY KEY (id_terminal, id_venta, Secuencia)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
