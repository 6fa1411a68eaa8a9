-- Daily background tasks; the UPDATE on this row is the lock one station takes.
CREATE TABLE tbl_tareas_sistema (
  tarea VARCHAR(60) NOT NULL,
  activa TINYINT NOT NULL DEFAULT 1,
  en_curso TINYINT NOT NULL DEFAULT 0,
  inicio_curso DATETIME NULL,
  usuario VARCHAR(50) NULL,
  ultima_ejecucion DATETIME NULL,
  ultimo_resultado VARCHAR(20) NULL,
  mensaje VARCHAR(500) NULL,
  PRIMARY KEY (tarea)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
