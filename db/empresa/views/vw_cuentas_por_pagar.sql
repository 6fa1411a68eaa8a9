-- Purchase documents with what was paid on each and its due-date alert (frmRegistroCompras).
CREATE OR REPLACE VIEW vw_cuentas_por_pagar AS
SELECT cc.id, cc.ruc_proveedor, cc.razon_social,
       COALESCE(t10.descripcion_corta, cc.tipo_doc) AS tipo_documento,
       CONCAT(cc.serie, '-', cc.numero) AS documento,
       cc.fecha_emision, cc.fecha_vencimiento, cc.moneda, cc.total,
       IFNULL(pag.total_pagado, 0) AS total_pagado,
       cc.total - IFNULL(pag.total_pagado, 0) AS saldo,
       CASE WHEN cc.estado = 'PAGADO' OR IFNULL(pag.total_pagado, 0) >= cc.total THEN 'PAGADO'
            WHEN IFNULL(pag.total_pagado, 0) > 0 THEN 'PARCIAL'
            ELSE cc.estado END AS estado,
       CASE WHEN cc.estado = 'PAGADO' OR IFNULL(pag.total_pagado, 0) >= cc.total THEN 'PAGADO'
            WHEN cc.fecha_vencimiento IS NULL THEN 'VIGENTE'
            WHEN cc.fecha_vencimiento < CURDATE() THEN 'VENCIDO'
            WHEN cc.fecha_vencimiento <= DATE_ADD(CURDATE(), INTERVAL 7 DAY) THEN 'POR VENCER'
            ELSE 'VIGENTE' END AS alerta,
       cc.origen
  FROM tbl_compras_cabecera cc
  LEFT JOIN tbl_sunat_tabla10 t10 ON t10.codigo = cc.tipo_doc
  LEFT JOIN (SELECT id_compra, SUM(monto) AS total_pagado FROM tbl_compras_pago GROUP BY id_compra) pag
         ON pag.id_compra = cc.id
 WHERE cc.estado <> 'ANULADO';
