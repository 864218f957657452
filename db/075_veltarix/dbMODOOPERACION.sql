-- Tabla fija dbMODOOPERACION (CLS_dbMODOOPERACIONDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbMODOOPERACION') IS NULL
    CREATE TABLE dbMODOOPERACION (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
