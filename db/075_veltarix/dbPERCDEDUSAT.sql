-- Catálogo del SAT de percepciones (P), deducciones (D) y otros pagos (O) del complemento de nómina 1.2
-- (CLS_dbPERCDEDUSATDAL.CreaEstructura); el visor y los acumulados lo unen por Tipo y Clave.
IF OBJECT_ID('dbPERCDEDUSAT') IS NULL
    CREATE TABLE dbPERCDEDUSAT (Tipo nvarchar(1) NOT NULL, Clave nvarchar(3) NOT NULL, Descripcion nvarchar(250) NOT NULL DEFAULT '')
