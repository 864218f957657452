-- Tabla fija dbSTPSProbatorios (CLS_dbSTPSProbatoriosDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbSTPSProbatorios') IS NULL
    CREATE TABLE dbSTPSProbatorios (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
