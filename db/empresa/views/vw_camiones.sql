-- Truck list (Camiones, PlanificadorCamionesManual): Movilidad_id first, it is the key Camion loads.
CREATE OR REPLACE VIEW vw_camiones AS
SELECT m.id AS Movilidad_id, m.Placa, m.Descripcion, m.Registro, m.Volumen, m.Peso,
       m.id_chofer, IFNULL(t.Nombres, '') AS Nombres, IFNULL(t.Apellidos, '') AS Apellidos,
       IFNULL(e.RazonSocial, '') AS Transportista,
       CASE WHEN m.Estado = 1 THEN 'Activo' ELSE 'Inactivo' END AS Estado
  FROM tbl_movilidades m
  LEFT JOIN tbl_transportistas t ON t.id = m.id_chofer
  LEFT JOIN tbl_transp_empresas e ON e.id = m.id_transp_emp;
