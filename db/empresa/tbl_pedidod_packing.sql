-- Route planning: orders listed for dispatch on FechaEntrega (sp_alistar_pedidos_por_demanda),
-- with their delivery zone, the truck and driver assigned and the load they need.
-- estado 1 listed, 2 ready to issue documents.
CREATE TABLE tbl_pedidod_packing (
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  FechaEntrega DATE NOT NULL,
  id_Zona INT NULL,
  id_Camion INT NULL,
  id_chofer INT NULL,
  Peso DECIMAL(14,3) NOT NULL DEFAULT 0,
  Volumen DECIMAL(14,4) NOT NULL DEFAULT 0,
  estado INT NOT NULL DEFAULT 1,
  PRIMARY KEY (id_terminal, id_venta),
  KEY ix_packing_fecha (FechaEntrega, id_Zona)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
