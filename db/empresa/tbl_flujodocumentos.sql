-- Chain of documents: which document (TDAnterior/SerieAnterior/NumeroAnterior) a document
-- (TipDoc/SerieDoc/NumeroDoc) comes from, and the order behind them.
CREATE TABLE tbl_flujodocumentos (
  id INT NOT NULL AUTO_INCREMENT,
  Evento VARCHAR(5) NULL,
  Fecha DATETIME NULL,
  TDPedido VARCHAR(2) NULL,
  SeriePedido INT NULL,
  NumeroPedido INT NULL,
  TDAnterior VARCHAR(2) NULL,
  SerieAnterior INT NULL,
  NumeroAnterior INT NULL,
  TipDoc VARCHAR(2) NULL,
  SerieDoc INT NULL,
  NumeroDoc INT NULL,
  PRIMARY KEY (id),
  UNIQUE KEY ux_doc (Evento, TipDoc, SerieDoc, NumeroDoc, TDAnterior, SerieAnterior, NumeroAnterior)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
