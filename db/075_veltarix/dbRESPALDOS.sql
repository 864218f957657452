-- Tabla fija dbRESPALDOS (CLS_dbRESPALDOSDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbRESPALDOS') IS NULL
    CREATE TABLE dbRESPALDOS (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
