-- Key/value settings of the outside services (frmConfigApisExternas): addresses, keys, switches.
CREATE TABLE tbl_config_apis_externas (
  clave VARCHAR(60) NOT NULL,
  valor VARCHAR(500) NULL,
  PRIMARY KEY (clave)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
