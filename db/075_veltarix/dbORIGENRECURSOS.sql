-- Tabla fija dbORIGENRECURSOS (CLS_dbORIGENRECURSOSDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbORIGENRECURSOS') IS NULL
    CREATE TABLE dbORIGENRECURSOS (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
