-- Tabla fija dbRECIBOS (CLS_dbRECIBOSDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbRECIBOS') IS NULL
    CREATE TABLE dbRECIBOS (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
