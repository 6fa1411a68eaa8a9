-- A few ubigeo codes (INEI) to start with; the full catalogue is loaded by the user.
INSERT INTO tbl_ubigeo (id, Distrito, Provincia, Region, Pais) VALUES
 ('150101', 'LIMA', 'LIMA', 'LIMA', 'PERU'),
 ('150122', 'MIRAFLORES', 'LIMA', 'LIMA', 'PERU'),
 ('150131', 'SAN ISIDRO', 'LIMA', 'LIMA', 'PERU'),
 ('150130', 'SAN BORJA', 'LIMA', 'LIMA', 'PERU'),
 ('150140', 'SANTIAGO DE SURCO', 'LIMA', 'LIMA', 'PERU'),
 ('070101', 'CALLAO', 'CALLAO', 'CALLAO', 'PERU'),
 ('040101', 'AREQUIPA', 'AREQUIPA', 'AREQUIPA', 'PERU'),
 ('130101', 'TRUJILLO', 'TRUJILLO', 'LA LIBERTAD', 'PERU');
