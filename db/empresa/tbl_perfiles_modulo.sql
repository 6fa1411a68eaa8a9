-- Module permissions of each profile.
CREATE TABLE tbl_perfiles_modulo (
  id_perfil INT NOT NULL,
  modulo VARCHAR(100) NOT NULL,
  puede_ver INT NOT NULL DEFAULT 0,
  puede_insertar INT NOT NULL DEFAULT 0,
  puede_editar INT NOT NULL DEFAULT 0,
  puede_eliminar INT NOT NULL DEFAULT 0,
  PRIMARY KEY (id_perfil, modulo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;
