-- Tabla fija dbTABLASISR (CLS_dbTABLASISRDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbTABLASISR') IS NULL
    CREATE TABLE dbTABLASISR (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
