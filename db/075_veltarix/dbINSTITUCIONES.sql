-- Tabla fija dbINSTITUCIONES (CLS_dbINSTITUCIONESDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbINSTITUCIONES') IS NULL
    CREATE TABLE dbINSTITUCIONES (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
