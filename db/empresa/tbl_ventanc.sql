-- Quantities of each line of a base document (tdo/serieo/docuo/seco) returned by a credit note.
CREATE TABLE tbl_ventanc (
  td VARCHAR(2) NOT NULL,
  serie INT NOT NULL,
  docu INT NOT NULL,
  sec INT NOT NULL,
  tdo VARCHAR(2) NOT NULL,
  serieo INT NOT NULL,
  docuo INT NOT NULL,
  seco INT NOT NULL,
  cantidad DECIMAL(14,3) NOT NULL DEFAULT 0,
  PRIMARY KEY (td, serie, docu, sec),
  KEY ix_origen (tdo, serieo, docuo, seco)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
