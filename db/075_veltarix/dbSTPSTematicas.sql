-- Tabla fija dbSTPSTematicas (CLS_dbSTPSTematicasDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbSTPSTematicas') IS NULL
    CREATE TABLE dbSTPSTematicas (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
