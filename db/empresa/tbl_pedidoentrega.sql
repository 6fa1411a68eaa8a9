-- Delivery data of an order or a delivery sale: who receives it, where, and the map point (lat/lng,
-- geo_fuente) when known. One row per order.
CREATE TABLE tbl_pedidoentrega (
  id_terminal INT NOT NULL,
  id_venta INT NOT NULL,
  Id VARCHAR(20) NULL,
  Nombres VARCHAR(250) NULL,
  Telefono VARCHAR(50) NULL,
  Email VARCHAR(200) NULL,
  Direccion VARCHAR(300) NULL,
  Distrito VARCHAR(150) NULL,
  Provincia VARCHAR(150) NULL,
  Region VARCHAR(150) NULL,
  referencia VARCHAR(300) NULL,
  lat DOUBLE NULL,
  lng DOUBLE NULL,
  geo_fuente VARCHAR(30) NULL,
  PRIMARY KEY (id_terminal, id_venta)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
