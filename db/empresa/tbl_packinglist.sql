-- Packing labels of imported items: a box (UMPaking) holds Cantidad units (UMMinima).
CREATE TABLE tbl_packinglist (
  Id INT NOT NULL AUTO_INCREMENT,
  Codigo VARCHAR(30) NOT NULL,
  Descripcion VARCHAR(250) NULL,
  Color VARCHAR(50) NULL,
  UMPaking VARCHAR(50) NULL,
  Cantidad INT NOT NULL DEFAULT 0,
  UMMinima VARCHAR(50) NULL,
  Distribucion VARCHAR(150) NULL,
  PRIMARY KEY (Id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
