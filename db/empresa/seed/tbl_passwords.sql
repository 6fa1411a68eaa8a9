-- The actions the authorization screens list, all off until switched on in "Acciones controladas".
INSERT INTO tbl_passwords (Tipo, Controlar, Password) VALUES
 ('ANULARDOCUMENTO', 0, '1234'),
 ('ANULARPEDIDO', 0, '1234'),
 ('ANULARITEMPEDIDO', 0, '1234'),
 ('EDITARPEDIDO', 0, '1234'),
 ('BONIFICAR', 0, '1234'),
 ('CUPON_MANUAL', 0, '1234');
