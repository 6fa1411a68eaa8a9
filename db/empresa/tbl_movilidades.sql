-- Trucks. Dimensions in metres, Volumen in m3 and Peso (load capacity) in kg; id_chofer is the
-- usual driver, id_transp_emp the carrier company that owns it (its tipo gives the transport mode).
CREATE TABLE tbl_movilidades (
  id INT NOT NULL AUTO_INCREMENT,
  Placa VARCHAR(10) NOT NULL,
  Registro VARCHAR(30) NULL,
  Descripcion VARCHAR(150) NULL,
  Alto DECIMAL(10,3) NOT NULL DEFAULT 0,
  Largo DECIMAL(10,3) NOT NULL DEFAULT 0,
  Ancho DECIMAL(10,3) NOT NULL DEFAULT 0,
  Merma DECIMAL(10,3) NOT NULL DEFAULT 0,
  Volumen DECIMAL(12,3) NOT NULL DEFAULT 0,
  Peso DECIMAL(12,3) NOT NULL DEFAULT 0,
  id_chofer INT NULL,
  Estado TINYINT NOT NULL DEFAULT 1,
  ruc_transportista VARCHAR(11) NULL,
  razon_social_transportista VARCHAR(250) NULL,
  direccion_transportista VARCHAR(300) NULL,
  id_transp_emp INT NULL,
  PRIMARY KEY (id),
  UNIQUE KEY ux_placa (Placa)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
