-- Last SIRE ticket per period (JalraLia.SunatSireApiClient creates it the same way).
CREATE TABLE `tbl_sire_tickets_cache` ( `periodo` VARCHAR(6) NOT NULL,
  `num_ticket` VARCHAR(20) NOT NULL,
  `nombre_archivo` VARCHAR(255) DEFAULT NULL,
  `nombre_contenido` VARCHAR(255) DEFAULT NULL,
  `cod_tipo_archivo` VARCHAR(2) DEFAULT '00',
  `fecha_generacion` DATETIME NOT NULL,
  `fecha_descarga` DATETIME DEFAULT NULL,
  `estado` TINYINT(1) DEFAULT 1,
  `intentos_exitosos` INT DEFAULT 0,
  PRIMARY KEY (`periodo`) 
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
