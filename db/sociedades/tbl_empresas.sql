-- Companies served by this server; id is the company's RUC, BDNom its database.
CREATE TABLE tbl_empresas (
  id VARCHAR(20) NOT NULL,
  Nombre VARCHAR(200) NULL,
  BDNom VARCHAR(64) NULL,
  ServerIPBD VARCHAR(100) NULL,
  DBPort INT NULL,
  estado TINYINT NOT NULL DEFAULT 1,
  Hostmail VARCHAR(100) NULL,
  PingState VARCHAR(100) NULL,
  SSLMail VARCHAR(5) NOT NULL DEFAULT '0',
  Usermail VARCHAR(100) NULL,
  Passmail VARCHAR(100) NULL,
  UserSunat VARCHAR(50) NULL,
  PassSunat VARCHAR(50) NULL,
  FormaSunat VARCHAR(5) NOT NULL DEFAULT '0',
  CertificadoSunat VARCHAR(200) NULL,
  PasswordCertSunat VARCHAR(100) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;
