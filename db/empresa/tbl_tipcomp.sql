-- Document types; facturacion 0/1 = sales documents, 2 = order/flow types.
CREATE TABLE tbl_tipcomp (
  id VARCHAR(2) NOT NULL,
  Descripcion VARCHAR(100) NULL,
  facturacion INT NOT NULL DEFAULT 1,
  pasos_flujo VARCHAR(200) NULL,
  requiere_ruc TINYINT NOT NULL DEFAULT 0,
  td_comprobante VARCHAR(2) NULL,
  genera_guia TINYINT NOT NULL DEFAULT 0,
  guia_modo VARCHAR(4) NULL,
  estado_destino INT NOT NULL DEFAULT 0,
  PRIMARY KEY (id, facturacion)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
