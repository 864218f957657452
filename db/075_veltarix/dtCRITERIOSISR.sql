-- Tabla fija dtCRITERIOSISR (CLS_dtCRITERIOSISRDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dtCRITERIOSISR') IS NULL
    CREATE TABLE dtCRITERIOSISR (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
