-- Tabla fija dbPOLIZA_Path (CLS_dbPOLIZA_PathDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbPOLIZA_Path') IS NULL
    CREATE TABLE dbPOLIZA_Path (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
