-- Event codes of the document flow (tbl_flujodocumentos.Evento): name, colour and display order.
CREATE TABLE tbl_flujodocumentos_eventos (
  Evento VARCHAR(5) NOT NULL,
  Descripcion VARCHAR(100) NOT NULL,
  Color VARCHAR(9) NOT NULL DEFAULT '#9ca3af',
  Orden INT NOT NULL DEFAULT 0,
  PRIMARY KEY (Evento)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
