-- Sales document lines. Flag P = sold item, B/R/V = free (bonus) lines, S = component of a set.
-- Glosa: the free text of a line that has no item (manual credit and debit notes); it is not named
-- Descripcion so that the joins of tbl_ventad with tbl_articulos keep one Descripcion.
CREATE TABLE tbl_ventad (
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  TipDoc VARCHAR(2) NOT NULL,
  Secuencia INT NOT NULL,
  id_articulo VARCHAR(30) NULL,
  id_padre VARCHAR(30) NULL,
  Secu_Padre INT NULL,
  Flag VARCHAR(1) NOT NULL DEFAULT 'P',
  Inventario TINYINT NOT NULL DEFAULT 1,
  Cantidad DECIMAL(14,3) NOT NULL DEFAULT 0,
  Precio DECIMAL(14,4) NOT NULL DEFAULT 0,
  Costo DECIMAL(14,4) NOT NULL DEFAULT 0,
  Total DECIMAL(14,2) NOT NULL DEFAULT 0,
  Subtotal DECIMAL(14,2) NOT NULL DEFAULT 0,
  Impuestos DECIMAL(14,2) NOT NULL DEFAULT 0,
  Venta DECIMAL(14,2) NOT NULL DEFAULT 0,
  Glosa VARCHAR(250) NULL,
  Saldo DECIMAL(14,3) NULL,
  Devolver DECIMAL(14,3) NOT NULL DEFAULT 0,
  id_oferta INT NOT NULL DEFAULT 0,
  lpre INT NULL,
  id_tax INT NULL,
  Porc_descuento DECIMAL(8,4) NOT NULL DEFAULT 0,
  Descuentos DECIMAL(14,2) NOT NULL DEFAULT 0,
  id_cliente VARCHAR(20) NULL,
  Estado INT NOT NULL DEFAULT 0,
  PRIMARY KEY (TipDoc, id_terminal, id_venta, Secuencia)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
