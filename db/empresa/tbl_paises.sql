-- Countries (ISO 3166 numeric code).
CREATE TABLE tbl_paises (
  id INT NOT NULL,
  descripcion VARCHAR(100) NOT NULL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
