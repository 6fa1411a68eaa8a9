-- Direct per-user module permissions (1 allow, 0 none, negative = explicit deny).
CREATE TABLE tbl_permisos_modulo (
  id_usuario VARCHAR(50) NOT NULL,
  modulo VARCHAR(100) NOT NULL,
  nivel INT NOT NULL DEFAULT 0,
  puede_ver INT NOT NULL DEFAULT 0,
  puede_insertar INT NOT NULL DEFAULT 0,
  puede_editar INT NOT NULL DEFAULT 0,
  puede_eliminar INT NOT NULL DEFAULT 0,
  fecha_asignacion DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  usuario_asignacion VARCHAR(50) NULL,
  fecha_modificacion DATETIME NULL,
  PRIMARY KEY (id_usuario, modulo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;
