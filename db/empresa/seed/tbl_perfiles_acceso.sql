-- Access profiles the code names: SUPERADMIN (full access; AccesoDiscoverer grants it every module
-- it adds to the catalogue) and GERENTE (read as the GERENCIA role by MenuSecurityHelper).
INSERT INTO tbl_perfiles_acceso (id_perfil, nombre, descripcion, activo, usuario_creacion) VALUES
 (1, 'SUPERADMIN', 'Acceso total al sistema', 1, 'admin'),
 (2, 'GERENTE', 'Gerencia', 1, 'admin');
