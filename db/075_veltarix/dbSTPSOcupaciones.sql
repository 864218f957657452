-- Tabla fija dbSTPSOcupaciones (CLS_dbSTPSOcupacionesDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbSTPSOcupaciones') IS NULL
    CREATE TABLE dbSTPSOcupaciones (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
