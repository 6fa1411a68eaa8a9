INSERT INTO tbl_tomainventaz (id_Zona, Zona, Descripcion, id_almacen, Estado) VALUES
 (1, 'ZONA A', 'ESTANTERIA A - PRODUCTO TERMINADO', 1, 1),
 (2, 'ZONA B', 'ESTANTERIA B - INSUMOS', 1, 1);
