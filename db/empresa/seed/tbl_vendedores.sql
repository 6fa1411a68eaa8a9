INSERT INTO tbl_vendedores (id, Nombres, Email, Estado) VALUES
 ('V01', 'VENDEDOR OFICINA', 'ventas@empresa.demo', 1);
