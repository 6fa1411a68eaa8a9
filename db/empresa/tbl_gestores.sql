-- Collection agents (gestores de cobranza), kept by frmGestores through GestorRepository.
CREATE TABLE tbl_gestores (
  id VARCHAR(20) NOT NULL,
  Nombres VARCHAR(150) NOT NULL,
  Telefono VARCHAR(40) NULL,
  Email VARCHAR(150) NULL,
  Direccion VARCHAR(250) NULL,
  Observaciones VARCHAR(500) NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
