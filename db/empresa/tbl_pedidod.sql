-- Order lines. Flag P = sold item, B = bonus (free), S = component of a set (id_padre). Precio is
-- the unit price with tax; Total = Cantidad*Precio for P lines, Descuentos = Total*Porc_Descuento%,
-- Venta = Total-Descuentos, split into SubTotal and Impuestos by the item's tax (trg_pedidod_bi/bu).
-- Compromiso is the quantity reserved from stock; lprec the price list the line was priced from.
CREATE TABLE tbl_pedidod (
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  Secuencia INT NOT NULL,
  id_articulo VARCHAR(30) NOT NULL,
  id_padre VARCHAR(30) NULL,
  Secu_Padre INT NULL,
  id_oferta INT NOT NULL DEFAULT 0,
  Flag VARCHAR(1) NOT NULL DEFAULT 'P',
  Inventario TINYINT NOT NULL DEFAULT 1,
  id_tax INT NULL,
  Cantidad DECIMAL(14,3) NOT NULL DEFAULT 0,
  Surtida DECIMAL(14,3) NOT NULL DEFAULT 0,
  Pendiente DECIMAL(14,3) NOT NULL DEFAULT 0,
  Precio DECIMAL(14,4) NOT NULL DEFAULT 0,
  PrecioO DECIMAL(14,4) NOT NULL DEFAULT 0,
  lprec INT NULL,
  SubTotal DECIMAL(14,2) NOT NULL DEFAULT 0,
  Impuestos DECIMAL(14,2) NOT NULL DEFAULT 0,
  Porc_Descuento DECIMAL(8,4) NOT NULL DEFAULT 0,
  Descuentos DECIMAL(14,2) NOT NULL DEFAULT 0,
  Total DECIMAL(14,2) NOT NULL DEFAULT 0,
  Venta DECIMAL(14,2) NOT NULL DEFAULT 0,
  Compromiso DECIMAL(14,3) NOT NULL DEFAULT 0,
  Comentarios VARCHAR(300) NULL,
  Estado INT NOT NULL DEFAULT 1,
  PRIMARY KEY (id_terminal, id_venta, Secuencia)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
