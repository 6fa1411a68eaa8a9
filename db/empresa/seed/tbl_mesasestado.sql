INSERT INTO tbl_mesasestado (id, Estado) VALUES (0, 'Libre sin Servicio'), (1, 'Ocupada'), (2, 'Reservada');
