-- Login identities shared by all companies; password_hash is the SHA-256 hex of the password.
CREATE TABLE tbl_usuarios_globales (
  id INT NOT NULL AUTO_INCREMENT,
  email VARCHAR(150) NULL,
  nombre VARCHAR(150) NULL,
  password_hash VARCHAR(64) NULL,
  is_admin TINYINT NOT NULL DEFAULT 0,
  estado TINYINT NOT NULL DEFAULT 1,
  fecha_creacion DATETIME NULL,
  debe_cambiar_password TINYINT NOT NULL DEFAULT 0,
  login_attempts INT NOT NULL DEFAULT 0,
  lockout_time DATETIME NULL,
  ultimo_acceso DATETIME NULL,
  PRIMARY KEY (id),
  UNIQUE KEY uk_email (email)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;
