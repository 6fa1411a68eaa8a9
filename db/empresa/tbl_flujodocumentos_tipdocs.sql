-- Document types shown in the document flow, with their category.
CREATE TABLE tbl_flujodocumentos_tipdocs (
  TipDoc VARCHAR(2) NOT NULL,
  Descripcion VARCHAR(100) NOT NULL,
  Categoria VARCHAR(50) NULL,
  PRIMARY KEY (TipDoc)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
