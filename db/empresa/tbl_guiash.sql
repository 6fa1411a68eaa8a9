-- Dispatch guides (remission guides, SUNAT type 09): series id_terminal (a '09' row of
-- tbl_terminales), number id_venta. Column order matters: the route planner copies an order into
-- it with a positional INSERT ... SELECT. Estado 1 registered, 2 issued from an order, 3
-- dispatched, 99 void; DirEntrega is the customer's address number (tbl_cliedireciones),
-- id_tipmov the transfer reason, Comentarios 'Pedido:SSS-NNNNNN' when it comes from an order.
CREATE TABLE tbl_guiash (
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  FechaHora DATETIME NULL,
  id_cliente VARCHAR(20) NULL,
  Cliente VARCHAR(250) NULL,
  SubTotal DECIMAL(14,2) NOT NULL DEFAULT 0,
  Impuestos DECIMAL(14,2) NOT NULL DEFAULT 0,
  Total DECIMAL(14,2) NOT NULL DEFAULT 0,
  id_usuario VARCHAR(80) NULL,
  id_almacen INT NULL,
  id_moneda INT NULL DEFAULT 1,
  FechaPartida DATE NULL,
  Estado INT NOT NULL DEFAULT 1,
  DirEntrega INT NULL,
  Tramo2 VARCHAR(150) NULL,
  Comentarios VARCHAR(500) NULL,
  id_chofer INT NULL,
  id_camion INT NULL,
  Compromisos VARCHAR(20) NULL,
  id_tipmov VARCHAR(2) NULL,
  PesoBruto DECIMAL(14,3) NOT NULL DEFAULT 0,
  id_condpago INT NULL,
  OC VARCHAR(60) NULL,
  PRIMARY KEY (id_terminal, id_venta),
  KEY ix_guiash_fecha (FechaHora),
  KEY ix_guiash_coment (Comentarios(40))
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
