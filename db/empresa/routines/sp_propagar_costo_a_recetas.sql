-- Recomputes the cost totals (per batch and per unit, standard and real) of every recipe that uses
-- an input, from its lines: cantidad x (1 + merma%) x unit cost, as the recipe screen does.
DROP PROCEDURE IF EXISTS sp_propagar_costo_a_recetas;
DELIMITER $$
CREATE PROCEDURE sp_propagar_costo_a_recetas(IN p_insumo VARCHAR(30))
BEGIN
  UPDATE tbl_recetas r
    JOIN (SELECT d.id_receta,
                 SUM(d.cantidad * (1 + d.merma_pct / 100) * d.costo_real_vigente) totReal,
                 SUM(d.cantidad * (1 + d.merma_pct / 100) * d.costo_std_snapshot) totStd
            FROM tbl_recetas_detalle d
           WHERE d.id_receta IN (SELECT x.id_receta FROM tbl_recetas_detalle x WHERE x.id_insumo = p_insumo)
           GROUP BY d.id_receta) t ON t.id_receta = r.id
     SET r.costo_real_total = t.totReal,
         r.costo_real_unit = CASE WHEN r.rendimiento > 0 THEN t.totReal / r.rendimiento ELSE 0 END,
         r.costo_std_total = t.totStd,
         r.costo_std_unit = CASE WHEN r.rendimiento > 0 THEN t.totStd / r.rendimiento ELSE 0 END,
         r.fecha_actualizacion = NOW();
END$$
DELIMITER ;
