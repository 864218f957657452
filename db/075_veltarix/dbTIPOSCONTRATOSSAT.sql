-- Tabla fija dbTIPOSCONTRATOSSAT (CLS_dbTIPOSCONTRATOSSATDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbTIPOSCONTRATOSSAT') IS NULL
    CREATE TABLE dbTIPOSCONTRATOSSAT (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
