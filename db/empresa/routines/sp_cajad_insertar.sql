-- Adds a movement to a cash register session with the next sec; money out (pTipMov 1) is stored negative.
DELIMITER $$
CREATE PROCEDURE sp_cajad_insertar(IN pId INT, IN pTipMov INT, IN pTipo VARCHAR(5), IN pSerie VARCHAR(20),
                                   IN pDocumento VARCHAR(20), IN pMonto DECIMAL(14,2), IN pMedio INT,
                                   IN pReferencia VARCHAR(250), IN pUsuario VARCHAR(80), OUT pSec INT)
BEGIN
  SELECT IFNULL(MAX(sec), 0) + 1 INTO pSec FROM tbl_cajad WHERE id = pId FOR UPDATE;
  INSERT INTO tbl_cajad (id, sec, id_tipmov, Tipo, Serie, Documento, Monto, id_medio, Referencia, usuario_creacion)
  VALUES (pId, pSec, pTipMov, pTipo, pSerie, pDocumento,
          IF(pTipMov = 1, -ABS(pMonto), ABS(pMonto)), pMedio, pReferencia, pUsuario);
END$$
DELIMITER ;
