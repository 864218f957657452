-- Tabla fija dbCAT_BANCOS_SAT (CLS_dbCAT_BANCOS_SATDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbCAT_BANCOS_SAT') IS NULL
    CREATE TABLE dbCAT_BANCOS_SAT (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
