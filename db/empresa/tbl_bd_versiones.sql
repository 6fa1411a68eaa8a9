-- Schema scripts applied to this database (ActualizadorEsquema / OrquestadorEsquema create it the
-- same way when missing).
CREATE TABLE tbl_bd_versiones (
  id INT AUTO_INCREMENT PRIMARY KEY,
  carpeta VARCHAR(40) NOT NULL,
  archivo VARCHAR(160) NOT NULL,
  aplicado_en DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
  aplicado_por VARCHAR(80) NULL,
  equipo VARCHAR(80) NULL,
  duracion_ms INT NULL,
  resultado ENUM('OK','ERROR') NOT NULL DEFAULT 'OK',
  mensaje TEXT NULL,
  UNIQUE KEY uk_script (carpeta, archivo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
