-- Credentials of SUNAT's GRE API (row id=1) and its base URL: guides are posted to
-- {urlbase}{file name} and their tickets queried at {urlbase}envios/{ticket}.
CREATE TABLE tbl_api_gre (
  id INT NOT NULL,
  clientId VARCHAR(100) NULL,
  clientSecret VARCHAR(100) NULL,
  usersunat VARCHAR(50) NULL,
  passunat VARCHAR(100) NULL,
  urlbase VARCHAR(250) NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
