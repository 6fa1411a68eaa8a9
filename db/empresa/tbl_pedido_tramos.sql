-- Extra legs (transshipments) of an order's transport, after leg 1 (the order's own vehicle).
CREATE TABLE tbl_pedido_tramos (
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  orden INT NOT NULL,
  modalidad VARCHAR(2) NOT NULL DEFAULT '02',
  id_transp_emp INT NULL,
  ruc_transp VARCHAR(11) NULL,
  razon_transp VARCHAR(250) NULL,
  id_camion INT NULL,
  placa VARCHAR(10) NULL,
  id_chofer INT NULL,
  chofer_nombre VARCHAR(150) NULL,
  chofer_doc VARCHAR(15) NULL,
  chofer_licencia VARCHAR(20) NULL,
  punto_partida VARCHAR(300) NULL,
  punto_llegada VARCHAR(300) NULL,
  fecha_traslado DATE NULL,
  recoge_nombre VARCHAR(150) NULL,
  recoge_doc VARCHAR(20) NULL,
  recoge_telefono VARCHAR(30) NULL,
  PRIMARY KEY (id_terminal, id_venta, orden)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
