-- The first company of this database (sociedades.tbl_empresas id 20000000001) and its
-- administrator "admin" (login admin / admin123 through sociedades), working on series 1.
INSERT IGNORE INTO tbl_empresa (id, Nombre, Direccion, NomComercial, Estado, Restaurante)
VALUES ('20000000001', 'EMPRESA DEMO S.A.C.', 'AV. PRINCIPAL 100', 'EMPRESA DEMO', 1, 0);

INSERT IGNORE INTO tbl_usuarios (id, Nombres, Direccion, Rol, Pos, Sistema, Vendedor, Estado)
VALUES ('admin', 'ADMINISTRADOR', '', 'Administrador', 1, 1, 1, 1);

INSERT IGNORE INTO tbl_usuterminal (id_usuario, id_terminal, tipdoc)
VALUES ('admin', 1, 'PD'), ('admin', 1, '09'), ('admin', 1, '01'), ('admin', 1, '03');
