-- Tabla fija dbCODIGOSPOSTALES (CLS_dbCODIGOSPOSTALESDAL.CreaEstructura); sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbCODIGOSPOSTALES') IS NULL
    CREATE TABLE dbCODIGOSPOSTALES (codpos nvarchar(10) NOT NULL PRIMARY KEY, CLAVE_ENTIDAD int NOT NULL, desmun nvarchar(250) NULL)
