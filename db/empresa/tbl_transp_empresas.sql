-- Carrier companies. tipo: P = own fleet (private transport), T = carrier with fleet, A = agency
-- (both public transport).
CREATE TABLE tbl_transp_empresas (
  id INT NOT NULL AUTO_INCREMENT,
  RUC VARCHAR(11) NOT NULL,
  RazonSocial VARCHAR(250) NOT NULL,
  Direccion VARCHAR(300) NULL,
  RegistroMTC VARCHAR(30) NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  tipo VARCHAR(1) NOT NULL DEFAULT 'T',
  ubigeo VARCHAR(6) NULL,
  PRIMARY KEY (id),
  UNIQUE KEY ux_ruc (RUC)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
