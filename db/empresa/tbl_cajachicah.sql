-- Petty-cash boxes (caja chica). Column order matters: the list form reads estado as the 10th column.
-- estado: 0 borrador, 1 enviada, 2 aprobada, 3 cerrada, 4 observada, 5 liquidada, 99 anulada.
-- MontoEntregado is the sum of the box's assignments; MontoGastado the sum of its expense lines.
CREATE TABLE tbl_cajachicah (
  id INT NOT NULL AUTO_INCREMENT,
  Fecha DATE NOT NULL,
  id_Usuario VARCHAR(100) NULL,
  id_moneda INT NOT NULL DEFAULT 1,
  Gestor VARCHAR(100) NULL,
  Motivo VARCHAR(500) NULL,
  MontoEntregado DECIMAL(14,2) NOT NULL DEFAULT 0,
  MontoGastado DECIMAL(14,2) NOT NULL DEFAULT 0,
  SaldoaDevolver DECIMAL(14,2) NOT NULL DEFAULT 0,
  estado INT NOT NULL DEFAULT 0,
  fecha_limite DATE NULL,
  monto_limite DECIMAL(14,2) NULL,
  aprobado_por VARCHAR(100) NULL,
  fecha_aprobacion DATETIME NULL,
  semana INT AS (WEEK(Fecha)) VIRTUAL,
  PRIMARY KEY (id),
  KEY ix_cajachicah_estado (estado),
  KEY ix_cajachicah_gestor (Gestor)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
