-- Items of a price list. Articulo, Precios and PreciosLista insert by position, in this column
-- order: list, item, value without tax (Valv), price with tax (Precio), tax rate (Igv), discount
-- percent (dscto), discounted value and price (Valvd, preciod), then two flags.
CREATE TABLE tbl_listadepreciosdn (
  id INT NOT NULL,
  Id_Articulo VARCHAR(30) NOT NULL,
  Valv DECIMAL(18,5) NOT NULL DEFAULT 0,
  Precio DECIMAL(18,5) NOT NULL DEFAULT 0,
  Igv DECIMAL(8,4) NOT NULL DEFAULT 0,
  dscto DECIMAL(8,4) NOT NULL DEFAULT 0,
  Valvd DECIMAL(18,5) NOT NULL DEFAULT 0,
  preciod DECIMAL(18,5) NOT NULL DEFAULT 0,
  medida_venta DECIMAL(10,4) NOT NULL DEFAULT 0,
  bloqueado TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (id, Id_Articulo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
