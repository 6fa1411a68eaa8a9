-- Items. UMedida holds the unit code (tbl_umedida.id); id_categorias, id_subcategoria, id_marcas,
-- id_modelo, id_tipart and id_tax point at their catalogues; base is the packing unit
-- (tbl_um_conversion.id). costo_ultimo is the last purchase cost (sp_valorizaItem). costo_estandar is
-- the standard cost (who and when it last changed: *_act_costo_std); UnidadMedida is the unit a
-- production screen shows (the base unit, else Umedida).
CREATE TABLE tbl_articulos (
  id VARCHAR(30) NOT NULL,
  Descripcion VARCHAR(250) NULL,
  Comentarios TEXT NULL,
  Umedida VARCHAR(10) NULL,
  unidad_medida_base VARCHAR(10) NULL,
  EAN VARCHAR(50) NULL,
  id_categorias INT NULL,
  id_subcategoria INT NULL,
  id_marcas INT NULL,
  id_modelo INT NULL,
  id_tipart VARCHAR(4) NULL,
  id_tax INT NULL,
  Inventariable TINYINT NOT NULL DEFAULT 1,
  Imagen LONGBLOB NULL,
  comision DECIMAL(10,4) NOT NULL DEFAULT 0,
  base VARCHAR(10) NULL,
  alto DECIMAL(14,4) NOT NULL DEFAULT 0,
  largo DECIMAL(14,4) NOT NULL DEFAULT 0,
  ancho DECIMAL(14,4) NOT NULL DEFAULT 0,
  volumen DECIMAL(18,6) NOT NULL DEFAULT 0,
  peso DECIMAL(14,4) NOT NULL DEFAULT 0,
  costo_estandar DECIMAL(18,6) NULL,
  costo_ultimo DECIMAL(18,6) NULL,
  estado TINYINT NOT NULL DEFAULT 1,
  fecha_act_costo_std DATETIME NULL,
  usuario_act_costo_std VARCHAR(60) NULL,
  UnidadMedida VARCHAR(10) AS (IFNULL(unidad_medida_base, Umedida)) VIRTUAL,
  PRIMARY KEY (id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
