-- SUNAT REST API credentials and base URL (row id=1). When urlbase is not a sunat.gob.pe host, the
-- SIRE and CPE-query clients send every SUNAT call to that server (JalraLiaConfig.UrlServicio).
CREATE TABLE tbl_monitor_sunat_api_gre (
  id INT NOT NULL AUTO_INCREMENT,
  Descripcion VARCHAR(100) NULL,
  urlbase VARCHAR(250) NULL,
  clientId VARCHAR(100) NULL,
  clientSecret VARCHAR(100) NULL,
  usersunat VARCHAR(50) NULL,
  passunat VARCHAR(100) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
