-- Applies a credit note (07) in receivables to the document it credits (tbl_ncfactor), as a collection
-- voucher with one line on that document and one on the note, for what both still have open (a
-- compensation). A note on a cash sale has no receivable: nothing is applied.
DELIMITER $$
CREATE PROCEDURE sp_ncreditoabona(IN pSerie INT, IN pNota INT)
BEGIN
  DECLARE vTdo VARCHAR(2);
  DECLARE vSerieo INT;
  DECLARE vDoco INT;
  DECLARE vMonto DECIMAL(14,2);
  DECLARE vVoucher INT;
  SET vTdo = (SELECT tdo FROM tbl_ncfactor WHERE td = '07' AND serie = pSerie AND correlativo = pNota);
  SET vSerieo = (SELECT serieo FROM tbl_ncfactor WHERE td = '07' AND serie = pSerie AND correlativo = pNota);
  SET vDoco = (SELECT correlativoo FROM tbl_ncfactor WHERE td = '07' AND serie = pSerie AND correlativo = pNota);
  SET vMonto = LEAST((SELECT -Saldo FROM tbl_cuentasxcobrarh WHERE tipdoc = '07' AND id_terminal = pSerie AND id_venta = pNota),
                     (SELECT Saldo FROM tbl_cuentasxcobrarh WHERE tipdoc = vTdo AND id_terminal = vSerieo AND id_venta = vDoco));
  IF vMonto > 0 THEN
    INSERT INTO tbl_cuentaxcobrarv (fecha) VALUES (NOW());
    SET vVoucher = LAST_INSERT_ID();
    INSERT INTO tbl_cuentasxcobrard (voucher, sec, id_terminal, id_venta, tipdoc, fecha, tippag, referencia, Monto)
    VALUES (vVoucher, 1, vSerieo, vDoco, vTdo, CURDATE(), (SELECT id FROM tbl_metodospago WHERE nombre = 'COMPENSACION'),
            CONCAT('NC 07 ', pSerie, '-', pNota), vMonto),
           (vVoucher, 2, pSerie, pNota, '07', CURDATE(), (SELECT id FROM tbl_metodospago WHERE nombre = 'COMPENSACION'),
            CONCAT(vTdo, ' ', vSerieo, '-', vDoco), vMonto);
  END IF;
END$$
DELIMITER ;
