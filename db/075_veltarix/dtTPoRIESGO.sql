-- Tabla fija dtTPoRIESGO (CLS_dtTPoRIESGODAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dtTPoRIESGO') IS NULL
    CREATE TABLE dtTPoRIESGO (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
