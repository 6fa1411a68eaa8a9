-- Synchronisation files Download takes only once (the others are taken on every run).
CREATE TABLE tbl_fileunique (
  archivo VARCHAR(255) NOT NULL,
  PRIMARY KEY (archivo)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
