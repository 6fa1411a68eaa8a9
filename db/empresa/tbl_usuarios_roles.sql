CREATE TABLE tbl_usuarios_roles (
  id INT NOT NULL AUTO_INCREMENT,
  id_usuario VARCHAR(50) NOT NULL,
  rol VARCHAR(50) NOT NULL,
  activo TINYINT(1) NOT NULL DEFAULT 1,
  usuario_asignacion VARCHAR(50) NULL,
  fecha_asignacion DATETIME NULL DEFAULT CURRENT_TIMESTAMP,
  fecha_modificacion DATETIME NULL,
  PRIMARY KEY (id),
  UNIQUE KEY uk_usuario_rol (id_usuario, rol)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
