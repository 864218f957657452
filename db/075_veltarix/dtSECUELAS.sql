-- Tabla fija dtSECUELAS (CLS_dtSECUELASDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dtSECUELAS') IS NULL
    CREATE TABLE dtSECUELAS (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
