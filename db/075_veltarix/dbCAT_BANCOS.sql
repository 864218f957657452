-- Tabla fija dbCAT_BANCOS (CLS_dbCAT_BANCOSDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbCAT_BANCOS') IS NULL
    CREATE TABLE dbCAT_BANCOS (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
