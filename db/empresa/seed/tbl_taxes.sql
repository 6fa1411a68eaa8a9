INSERT INTO tbl_taxes (id, id_taxes, Factor) VALUES (1, 1, 18), (2, 2, 0), (3, 3, 0);
