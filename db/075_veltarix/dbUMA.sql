-- Tabla fija dbUMA (CLS_dbUMADAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbUMA') IS NULL
    CREATE TABLE dbUMA (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
