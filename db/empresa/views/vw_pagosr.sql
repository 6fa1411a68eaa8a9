-- Payments credited to sales documents that are not void: one row per payment with its method
-- (id, Metodo), currency symbol, the document's date and the register (caja) it was taken in.
CREATE OR REPLACE VIEW vw_pagosr AS
SELECT p.id_tpago AS id, p.TipDoc AS tipdoc, p.id_terminal, p.Id_venta AS id_venta, p.Secuencia,
       IFNULL(m.descripcion, CONCAT('Metodo ', p.id_tpago)) AS Metodo,
       p.Monto, p.Dinero, p.Pago, p.Cambio, p.Referencia, IFNULL(mo.Simbolo, 'S/') AS Simbolo,
       v.Fecha, v.id_caja AS caja
FROM tbl_pagos p
JOIN tbl_ventah v ON v.id_terminal = p.id_terminal AND v.id_venta = p.Id_venta AND v.TipDoc = p.TipDoc
LEFT JOIN tbl_metodos m ON m.id = p.id_tpago
LEFT JOIN tbl_monedas mo ON mo.id = p.id_moneda
WHERE v.Estado <> 99;
