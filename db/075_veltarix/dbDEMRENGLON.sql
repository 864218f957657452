-- Tabla fija dbDEMRENGLON (CLS_dbDEMRENGLONDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbDEMRENGLON') IS NULL
    CREATE TABLE dbDEMRENGLON (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
