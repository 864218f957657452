-- Tabla fija dbCAMPOS_MELRETIX (CLS_dbCAMPOS_MELRETIXDAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbCAMPOS_MELRETIX') IS NULL
    CREATE TABLE dbCAMPOS_MELRETIX (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
