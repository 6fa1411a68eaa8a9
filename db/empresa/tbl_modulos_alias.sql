-- Current control name -> stable permission key.
CREATE TABLE tbl_modulos_alias (
  control VARCHAR(100) NOT NULL,
  clave VARCHAR(100) NOT NULL,
  PRIMARY KEY (control)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;
