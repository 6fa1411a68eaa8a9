-- Latest released version of each program; a terminal older than it must update before login.
CREATE TABLE tbl_software (
  software VARCHAR(50) NOT NULL,
  lastversion VARCHAR(20) NULL,
  PRIMARY KEY (software)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
