-- Accounts the program connects with (db/load.sh runs this as the MariaDB root user).
-- nanouser: the service account of LoginCentral/LoginsUser/HubEmpresas; its password is
--   ConstantesDE.EspacioNombres.PassowrdRoot (src/ConstantesDE.vb).
-- admin: the per-company MySQL user with the same name and password as the seeded local user
--   (Loguin, CambiarPassword and LoginCentral's native check connect as the user itself).
CREATE USER IF NOT EXISTS 'nanouser'@'localhost' IDENTIFIED BY 'Nan0#Svc.2024';
CREATE USER IF NOT EXISTS 'nanouser'@'127.0.0.1' IDENTIFIED BY 'Nan0#Svc.2024';
ALTER USER 'nanouser'@'localhost' IDENTIFIED BY 'Nan0#Svc.2024';
ALTER USER 'nanouser'@'127.0.0.1' IDENTIFIED BY 'Nan0#Svc.2024';
GRANT ALL PRIVILEGES ON *.* TO 'nanouser'@'localhost' WITH GRANT OPTION;
GRANT ALL PRIVILEGES ON *.* TO 'nanouser'@'127.0.0.1' WITH GRANT OPTION;

CREATE USER IF NOT EXISTS 'admin'@'localhost' IDENTIFIED BY 'admin123';
CREATE USER IF NOT EXISTS 'admin'@'127.0.0.1' IDENTIFIED BY 'admin123';
ALTER USER 'admin'@'localhost' IDENTIFIED BY 'admin123';
ALTER USER 'admin'@'127.0.0.1' IDENTIFIED BY 'admin123';
GRANT ALL PRIVILEGES ON ralralio_demo.* TO 'admin'@'localhost';
GRANT ALL PRIVILEGES ON ralralio_demo.* TO 'admin'@'127.0.0.1';
FLUSH PRIVILEGES;
