-- Tabla fija dtENTIDADES (CLS_dtENTIDADESDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dtENTIDADES') IS NULL
    CREATE TABLE dtENTIDADES (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
