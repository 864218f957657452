-- Tabla fija dbTIPOSPAGO (CLS_dbTIPOSPAGODAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbTIPOSPAGO') IS NULL
    CREATE TABLE dbTIPOSPAGO (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
