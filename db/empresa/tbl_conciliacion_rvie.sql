-- Follow-up notes of the RVIE reconciliation (JalraLia.ConciliacionRvie creates it the same way).
CREATE TABLE `tbl_conciliacion_rvie` (
  `periodo` VARCHAR(6) NOT NULL,
  `tipo` VARCHAR(2) NOT NULL,
  `serie` VARCHAR(10) NOT NULL,
  `numero` INT UNSIGNED NOT NULL,
  `motivo` VARCHAR(80) NULL,
  `observacion` TEXT NULL,
  `estado_conciliacion` ENUM('PENDIENTE','REVISADO','AJUSTADO','IGNORADO') NOT NULL DEFAULT 'PENDIENTE',
  `usuario` VARCHAR(20) NULL,
  `fecha_actualizacion` DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP,
  PRIMARY KEY (`periodo`,
  `tipo`,
  `serie`,
  `numero`),
  INDEX `idx_estado` (`estado_conciliacion`)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_unicode_ci;
