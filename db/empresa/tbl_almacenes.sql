-- Warehouses. Almacen.Cargar reads the columns by position (0 id, 1 Descripcion, 2 Direccion,
-- 3 Contacto, 8 Estado); Entradas and Salidas are the last voucher numbers of each class
-- (Inventario), Transferencias and Ajustes those of the transfer and adjustment vouchers.
-- Establecimiento (SUNAT annex code) and Ubigeo are the departure point of a dispatch guide (Guias21).
CREATE TABLE tbl_almacenes (
  id INT NOT NULL AUTO_INCREMENT,
  Descripcion VARCHAR(100) NOT NULL,
  Direccion VARCHAR(200) NULL,
  Contacto VARCHAR(100) NULL,
  Entradas INT NOT NULL DEFAULT 0,
  Salidas INT NOT NULL DEFAULT 0,
  Transferencias INT NOT NULL DEFAULT 0,
  Ajustes INT NOT NULL DEFAULT 0,
  Estado TINYINT NOT NULL DEFAULT 1,
  Establecimiento VARCHAR(4) NULL,
  Ubigeo VARCHAR(6) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
