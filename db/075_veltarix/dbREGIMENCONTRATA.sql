-- Tabla fija dbREGIMENCONTRATA (CLS_dbREGIMENCONTRATADAL.CreaEstructura): catálogo clave / descripción; sus renglones los carga SaveCatalogoFijo.
IF OBJECT_ID('dbREGIMENCONTRATA') IS NULL
    CREATE TABLE dbREGIMENCONTRATA (CLAVE nvarchar(20) NOT NULL, DESCRIPCION nvarchar(250) NULL)
