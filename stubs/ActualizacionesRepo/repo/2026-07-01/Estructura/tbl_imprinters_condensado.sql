-- Modo de impresión por serie y equipo: condensado (1) o normal (0), para Terminal y el ticket de 80 mm.
ALTER TABLE tbl_imprinters ADD COLUMN Condensado TINYINT NOT NULL DEFAULT 1;
