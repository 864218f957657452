-- Tabla fija dbMETODOPAGO (CLS_dbMetodoPagoDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbMETODOPAGO') IS NULL
    CREATE TABLE dbMETODOPAGO (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
