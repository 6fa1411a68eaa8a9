CREATE OR REPLACE VIEW vw_ubigeo AS
SELECT id, Distrito, Provincia, Region, Pais FROM tbl_ubigeo;
