INSERT INTO tbl_monedas (id, Descripcion, Simbolo, iso, estado) VALUES
 (1, 'Soles', 'S/', 'PEN', 1),
 (2, 'Dólares americanos', '$', 'USD', 1),
 (3, 'Euros', '€', 'EUR', 1);
