-- Tabla fija dbCATRESPALDOS (CLS_dbCATRESPALDOSDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbCATRESPALDOS') IS NULL
    CREATE TABLE dbCATRESPALDOS (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
