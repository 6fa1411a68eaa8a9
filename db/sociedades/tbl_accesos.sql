-- Which login identity enters which company, and as which local user (tbl_usuarios.id there).
CREATE TABLE tbl_accesos (
  id VARCHAR(20) NOT NULL DEFAULT '',
  id_usuario VARCHAR(50) NULL,
  id_usuario_global INT NULL,
  id_empresa VARCHAR(20) NOT NULL,
  id_usuario_local VARCHAR(50) NOT NULL,
  canal VARCHAR(10) NOT NULL DEFAULT 'AMBOS',
  rol VARCHAR(50) NULL,
  estado TINYINT NOT NULL DEFAULT 1,
  fecha_creacion DATETIME NULL,
  fecha_revocacion DATETIME NULL,
  PRIMARY KEY (id_empresa, id_usuario_local),
  KEY ix_global (id_usuario_global)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;
