-- Tabla fija dbREFUNICA (CLS_dbREFUNICADAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbREFUNICA') IS NULL
    CREATE TABLE dbREFUNICA (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
