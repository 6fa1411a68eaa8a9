-- Credit limit of a customer (vw_creditoutilizado compares it with the open receivables).
CREATE TABLE tbl_cliente_limit_credit (
  id_cliente VARCHAR(20) NOT NULL,
  Monto DECIMAL(14,2) NOT NULL DEFAULT 0,
  PRIMARY KEY (id_cliente)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
