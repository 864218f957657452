-- Tabla fija dbDEMRENGLON (CLS_dbDEMRENGLONDAL.CreaEstructura); sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbDEMRENGLON') IS NULL
    CREATE TABLE dbDEMRENGLON (renglon int NOT NULL PRIMARY KEY, descripcion nvarchar(250) NOT NULL DEFAULT '')
