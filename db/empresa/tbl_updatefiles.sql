-- Files queued for mailing (order PDFs), one row per file name.
CREATE TABLE tbl_updatefiles (
  filename VARCHAR(255) NOT NULL,
  fecha DATETIME NULL,
  PRIMARY KEY (filename)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
