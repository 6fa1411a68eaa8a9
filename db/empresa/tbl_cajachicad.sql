-- Expense lines of a petty-cash box (tbl_cajachicah.id), numbered by seq.
CREATE TABLE tbl_cajachicad (
  id INT NOT NULL,
  seq INT NOT NULL,
  tipdoc VARCHAR(5) NULL,
  documento VARCHAR(40) NULL,
  id_proveedor VARCHAR(20) NULL,
  proveedor VARCHAR(250) NULL,
  descripcion VARCHAR(500) NULL,
  monto DECIMAL(14,2) NOT NULL DEFAULT 0,
  ceco VARCHAR(150) NULL,
  fecha_operacion DATE NULL,
  referencia VARCHAR(250) NULL,
  id_compra INT NULL,
  id_ingreso INT NULL,
  estado_sunat VARCHAR(5) NULL,
  estado_sunat_fecha DATETIME NULL,
  PRIMARY KEY (id, seq),
  KEY ix_cajachicad_documento (documento)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
