-- Tabla fija dbTITULOSRE (CLS_dbTITULOSREDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbTITULOSRE') IS NULL
    CREATE TABLE dbTITULOSRE (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
