-- Tabla fija dtRAMAIMSS (CLS_dtRAMAIMSSDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dtRAMAIMSS') IS NULL
    CREATE TABLE dtRAMAIMSS (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
