-- The profile of each user (one per user).
CREATE TABLE tbl_usuarios_perfil (
  id_usuario VARCHAR(50) NOT NULL,
  id_perfil INT NOT NULL,
  fecha_asignacion DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  usuario_asignacion VARCHAR(50) NULL,
  PRIMARY KEY (id_usuario)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;
