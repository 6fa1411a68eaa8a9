-- Catalogue of the modules (menu items) permissions are granted on.
CREATE TABLE tbl_modulos_catalogo (
  codigo VARCHAR(100) NOT NULL,
  clave VARCHAR(100) NULL,
  descripcion VARCHAR(200) NULL,
  categoria VARCHAR(100) NULL,
  orden INT NOT NULL DEFAULT 999,
  activo TINYINT NOT NULL DEFAULT 1,
  hereda TINYINT NOT NULL DEFAULT 1,
  critico TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (codigo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;
