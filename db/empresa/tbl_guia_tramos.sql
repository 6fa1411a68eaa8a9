-- Legs of the transport of a dispatch guide (series id_terminal, number id_venta), in order: public
-- transport legs (modalidad 01) with their carrier, start and end points and date, and who picks the
-- goods up. The guide PDF and the guide XML read them.
CREATE TABLE tbl_guia_tramos (
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  orden INT NOT NULL,
  modalidad VARCHAR(2) NOT NULL DEFAULT '01',
  ruc_transp VARCHAR(11) NULL,
  razon_transp VARCHAR(250) NULL,
  punto_partida VARCHAR(300) NULL,
  punto_llegada VARCHAR(300) NULL,
  fecha_traslado DATE NULL,
  recoge_nombre VARCHAR(150) NULL,
  recoge_doc VARCHAR(20) NULL,
  recoge_telefono VARCHAR(30) NULL,
  PRIMARY KEY (id_terminal, id_venta, orden)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
