-- First company (database ralralio_demo) and its administrator: user admin, password admin123
-- (password_hash = SHA-256 hex of the password, as LoginCentral.Sha256Hex computes it).
-- Its mail goes out through the local SMTP stand-in (stubs/SmtpLocal: Hostmail 127.0.0.1, port 587
-- with STARTTLS), sent by and logged in as facturacion@empresa.demo (the EMISOR of tbl_email).
-- Its SOL user for SUNAT's web services is MODDATOS / MODDATOS (the program signs in as RUC + SOL user,
-- 20000000001MODDATOS, which the SOAP stand-in stubs/SunatSoap accepts); it sends to SUNAT (FormaSunat 1).
INSERT INTO tbl_empresas (id, Nombre, BDNom, ServerIPBD, DBPort, estado, Hostmail, PingState, SSLMail, Usermail, Passmail,
                          UserSunat, PassSunat, FormaSunat, CertificadoSunat, PasswordCertSunat)
VALUES ('20000000001', 'EMPRESA DEMO S.A.C.', 'ralralio_demo', '127.0.0.1', 3306, 1, '127.0.0.1', '127.0.0.1', '1', 'facturacion@empresa.demo', 'smtp-local',
        'MODDATOS', 'MODDATOS', '1', '', '');

INSERT INTO tbl_usuarios_globales (id, email, nombre, password_hash, is_admin, estado, fecha_creacion, debe_cambiar_password, login_attempts)
VALUES (1, 'local:20000000001:admin', 'ADMINISTRADOR', SHA2('admin123', 256), 1, 1, NOW(), 0, 0);

INSERT INTO tbl_accesos (id, id_usuario, id_usuario_global, id_empresa, id_usuario_local, canal, rol, estado, fecha_creacion)
VALUES ('', 'admin', 1, '20000000001', 'admin', 'AMBOS', 'ADMINISTRADOR', 1, NOW());

INSERT INTO tbl_roles (nombre, estado) VALUES ('ADMINISTRADOR', 1), ('CAJERO', 1), ('VENDEDOR', 1);
