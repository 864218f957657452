-- Tabla fija dbTIPOSJORNADAS (CLS_dbTIPOSJORNADASDAL.CreaEstructura); sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbTIPOSJORNADAS') IS NULL
    CREATE TABLE dbTIPOSJORNADAS (cve198 nvarchar(20) NOT NULL PRIMARY KEY, txt363 nvarchar(250) NULL)
