-- Tabla fija dbCODIGOSPOSTALES (CLS_dbCODIGOSPOSTALESDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbCODIGOSPOSTALES') IS NULL
    CREATE TABLE dbCODIGOSPOSTALES (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
