-- Tables with the name of their room (AREA), for lists and printed tickets.
CREATE OR REPLACE VIEW vw_mesas AS
SELECT m.id, m.Descripcion, m.Numero, IFNULL(a.Descripcion, '') AS AREA, m.Estado
  FROM tbl_mesas m
  LEFT JOIN tbl_areas a ON a.id = m.id_area;
