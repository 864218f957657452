-- Tabla fija dbCATEGORIASNOMINA (CLS_dbCATEGORIASNOMINADAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbCATEGORIASNOMINA') IS NULL
    CREATE TABLE dbCATEGORIASNOMINA (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
