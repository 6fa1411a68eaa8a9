-- Item -> modifier group pairs offered at the point of sale and on the tablets.
CREATE OR REPLACE VIEW vw_articulo_modificadores AS
SELECT am.id_articulo, am.id_grupo
  FROM tbl_articulo_modificadores am;
