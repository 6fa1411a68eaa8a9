-- Access profiles (SUPERADMIN grants everything).
CREATE TABLE tbl_perfiles_acceso (
  id_perfil INT NOT NULL AUTO_INCREMENT,
  nombre VARCHAR(60) NOT NULL,
  descripcion VARCHAR(200) NULL,
  activo TINYINT NOT NULL DEFAULT 1,
  usuario_creacion VARCHAR(50) NULL,
  fecha_creacion DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (id_perfil),
  UNIQUE KEY uk_nombre (nombre)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;
