-- Tabla fija dbREGIMENFISCALSAT (CLS_dbREGIMENFISCALSATDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbREGIMENFISCALSAT') IS NULL
    CREATE TABLE dbREGIMENFISCALSAT (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
