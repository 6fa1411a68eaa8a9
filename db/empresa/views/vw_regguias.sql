-- Dispatch guide register (RegistrodeGuias). Column order matters: 0 serie, 1 documento,
-- 6 id_cliente (its document folder) and 14 estado are read by position.
CREATE OR REPLACE VIEW vw_regguias AS
SELECT g.id_terminal AS serie, g.id_venta AS documento, CAST(g.FechaHora AS DATE) AS fecha,
       TIME_FORMAT(g.FechaHora, '%H:%i:%s') AS hora, IFNULL(g.Compromisos, '') AS compromisos,
       g.FechaPartida AS partida, g.id_cliente, g.Cliente AS RazonSocial, IFNULL(g.Tramo2, '') AS destino,
       IFNULL(m.Placa, '') AS placa, IFNULL(CONCAT(t.Nombres, ' ', IFNULL(t.Apellidos, '')), '') AS chofer,
       IFNULL(g.id_tipmov, '') AS motivo, IFNULL(g.Comentarios, '') AS comentarios,
       IFNULL(s.mensaje, '') AS sunat, g.Estado AS estado, IFNULL(s.observaciones, '') AS observaciones
  FROM tbl_guiash g
  LEFT JOIN tbl_movilidades m ON m.id = g.id_camion
  LEFT JOIN tbl_transportistas t ON t.id = g.id_chofer
  LEFT JOIN tbl_monitor_sunat_gre s ON s.Serie = g.id_terminal AND s.Correlativo = g.id_venta;
