-- Tabla fija dbTIPOSJORNADAS (CLS_dbTIPOSJORNADASDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbTIPOSJORNADAS') IS NULL
    CREATE TABLE dbTIPOSJORNADAS (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
