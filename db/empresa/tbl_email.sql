-- Mail addresses of the company and who gets which mail: tipo EMISOR is the company's own address
-- (copied on receivables reports, default recipient); the flags add the address as Bcc to issued
-- documents (Documentos), order notices (Notificaciones), cash-close reports (InformeCaja) and petty
-- cash notices (CajaChica).
CREATE TABLE tbl_email (
  id INT NOT NULL AUTO_INCREMENT,
  email VARCHAR(200) NOT NULL,
  tipo VARCHAR(20) NOT NULL DEFAULT 'COPIA',
  Documentos TINYINT NOT NULL DEFAULT 0,
  Notificaciones TINYINT NOT NULL DEFAULT 0,
  InformeCaja TINYINT NOT NULL DEFAULT 0,
  CajaChica TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
