-- The demo company's preparation areas (tipo 2): their comandas go to the area's printer. The
-- same areas are the atenciones of tbl_atencion (matched by description, as Articulo.vb does), to
-- which Impresoras ("Configurar comandas") gives a printer on each PC.
INSERT INTO tbl_areas (id, Descripcion, Estado, tipo, orden, activo, destino) VALUES
 (1, 'COCINA', 1, 2, 1, 1, 'IMPRESORA'),
 (2, 'BARRA', 1, 2, 2, 1, 'IMPRESORA');
INSERT INTO tbl_atencion (id, Descripcion) VALUES
 (1, 'COCINA'),
 (2, 'BARRA');
