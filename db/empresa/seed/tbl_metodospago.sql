INSERT INTO tbl_metodospago (id, nombre) VALUES (90, 'COMPENSACION');
