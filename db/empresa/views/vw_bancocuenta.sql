-- Active bank accounts of the company (treasury accounts) for the collection and payment forms.
CREATE OR REPLACE VIEW vw_bancocuenta AS
SELECT c.numero AS Cuenta, b.Nombre AS Banco, IFNULL(mo.Simbolo, '') AS Simbolo, c.id_moneda AS Moneda, c.id
  FROM tbl_tes_cuenta c
  JOIN tbl_bancos b ON b.id = c.id_banco
  LEFT JOIN tbl_monedas mo ON mo.id = c.id_moneda
 WHERE c.activo = 1;
