-- Tabla fija dbCON_CONFIG (CLS_dbCON_CONFIGDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbCON_CONFIG') IS NULL
    CREATE TABLE dbCON_CONFIG (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
