-- Tabla fija dbFESTIVOS (CLS_dbFESTIVOSDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbFESTIVOS') IS NULL
    CREATE TABLE dbFESTIVOS (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
