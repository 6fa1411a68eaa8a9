INSERT INTO tbl_upaises (Id, Nombre) VALUES ('156', 'CHINA'), ('840', 'ESTADOS UNIDOS'), ('152', 'CHILE'), ('724', 'ESPAÑA');
