-- Peruvian ubigeo codes (district, province, region).
CREATE TABLE tbl_ubigeo (
  id VARCHAR(6) NOT NULL,
  Distrito VARCHAR(100) NULL,
  Provincia VARCHAR(100) NULL,
  Region VARCHAR(100) NULL,
  Pais VARCHAR(60) NOT NULL DEFAULT 'PERU',
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
