-- Tabla fija dbDEMCONFIG (CLS_dbDEMCONFIGDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbDEMCONFIG') IS NULL
    CREATE TABLE dbDEMCONFIG (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
