-- Inventory vouchers (kardex headers), one per warehouse, class and voucher number. A header is
-- made by the first line of its voucher (trigger on tbl_inventad) and completed by Inventario.
-- AlmDestino/VouDestino: destination warehouse and its receiving voucher of a transfer (for a
-- purchase entry, VouDestino is its import costing sheet, tbl_impoitemsh.id).
CREATE TABLE tbl_inventah (
  id_almacen INT NOT NULL,
  ClaseMov VARCHAR(10) NOT NULL,
  Voucher INT NOT NULL,
  id_tipmov INT NULL,
  FechaHora DATETIME NULL,
  Referencia1 VARCHAR(100) NULL,
  Referencia2 VARCHAR(100) NULL,
  Referencia3 VARCHAR(100) NULL,
  Socio VARCHAR(250) NULL,
  AlmDestino INT NOT NULL DEFAULT 0,
  VouDestino INT NOT NULL DEFAULT 0,
  Estado TINYINT NOT NULL DEFAULT 0,
  Usuario VARCHAR(50) NULL,
  Comentarios VARCHAR(500) NULL,
  PRIMARY KEY (id_almacen, ClaseMov, Voucher),
  KEY ix_inventah_fecha (FechaHora),
  KEY ix_inventah_ref1 (Referencia1)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
