-- Idempotency keys of the tablet API: a request re-sent with the same key (new order, round,
-- split) does not repeat what it did.
CREATE TABLE tbl_api_idem (
  clave_idem VARCHAR(120) NOT NULL,
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  creado DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (clave_idem)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
