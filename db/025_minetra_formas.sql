-- Tablas que piden las formas y controles de LORVAVEX.MINETRA.WinForms (047) y sus clases de 046, en la base del
-- sistema (esquema espirit), con las columnas que su código lee y escribe:
--   dbSCHEDULE_CONFIG / dbSCHEDULE_ACTIVITIES   agendas por código (CLS_ScheduleConfigBAL.GetScheduleConfig) y sus
--                          actividades (CLS_Schedule.OpenActivity, desde la celda de día CTRL_DIA y los avisos
--                          xPWR100010); ESTADO 0 pendiente, 1 en proceso, 2 pospuesta, 3 terminada
--   dbTABLEROS             carpetas ("M") y tableros ("R") de control de xEBC360011 (CLS_TABLEROCONTROL): MENU20
--                          carpeta padre (0 la raíz), NOMREP20 reporte de dbCONF_REPORTES que da los datos, NIVELES20
--                          columnas de agrupación y DATOS20 columnas que se suman (separadas por coma); ESTATUS20 0 = baja
--   dbGRUPOS_FIRMANTES / dbIDIGITALIZADOR_DOCTOS   grupos firmantes con su carpeta del digitalizador y los documentos
--                          digitales que registra xEBD490010 (ruta, tamaño como texto, extensión y nombre)
--   book MailReportRelationBAL (tabla dbMAIL_REPORT_RELATION)   reportes adjuntos a cada plantilla de correo; el
--                          control CTL_MailFilesAttached borra el renglón del reporte que se quita
SET search_path = espirit, compat, public;

CREATE TABLE IF NOT EXISTS dbSCHEDULE_CONFIG (
    ID          int NOT NULL PRIMARY KEY,
    CODE        citext NOT NULL,
    DESCRIPTION citext NULL
);

CREATE TABLE IF NOT EXISTS dbSCHEDULE_ACTIVITIES (
    ID          int NOT NULL PRIMARY KEY,
    SCHEDULE_ID int NOT NULL,
    ASUNTO      citext NULL,
    FECHA       timestamp NULL,
    ESTADO      int NOT NULL DEFAULT 0,
    NOTAS       citext NULL
);

CREATE TABLE IF NOT EXISTS dbTABLEROS (
    ID        int NOT NULL PRIMARY KEY,
    NOMBRE20  citext NULL,
    FORREP20  citext NOT NULL DEFAULT 'R',
    MENU20    int NOT NULL DEFAULT 0,
    NOMREP20  citext NULL,
    NIVELES20 citext NULL,
    DATOS20   citext NULL,
    ESTATUS20 int NOT NULL DEFAULT 1
);

CREATE TABLE IF NOT EXISTS dbGRUPOS_FIRMANTES (
    ID               int NOT NULL PRIMARY KEY,
    DESCRIPCION      citext NULL,
    DIRDIGITALIZADOR citext NULL
);

CREATE TABLE IF NOT EXISTS dbIDIGITALIZADOR_DOCTOS (
    ID              int NOT NULL PRIMARY KEY,
    BOOKID          int NULL,
    DOCID           int NULL,
    CICLOID         int NULL,
    GRUPOFIRMANTEID int NULL,
    DESCRIPCION     citext NULL,
    ARCHIVODIR      citext NULL,
    FILESIZE        citext NULL,
    FILETYPE        citext NULL,
    FILENAME        citext NULL,
    FECHA           timestamp NULL
);

-- Encabezado del book MailReportRelationBAL (columnas propias de un book y las del renglón de relación).
CREATE TABLE IF NOT EXISTS dbMAIL_REPORT_RELATION (
    CVE_ENC        int NOT NULL PRIMARY KEY,
    CVE_BLOQ       int NULL,
    NUM_DOC        int NULL,
    FHA_ALTA       timestamp NULL,
    FHA_CAMBIO     timestamp NULL,
    USUARIO        citext NULL,
    REPORTID       int NULL,
    MAILTEMPLATEID int NULL
);

-- Su id (900) queda fuera de los que fija a sus books el instalador de 014 (CLS_CHKEspiritBAL.ChangeBookId, hasta 200).
INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FHA_CREA)
VALUES (900, 'MailReportRelationBAL', 'Reportes adjuntos a las plantillas de correo', now()) ON CONFLICT (CVE_BLOQ) DO NOTHING;
INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET)
SELECT 900, 'dbMAIL_REPORT_RELATION', '' WHERE NOT EXISTS (SELECT 1 FROM dbMAESTRA WHERE TAB_ENC = 'dbMAIL_REPORT_RELATION');

-- Una agenda para empezar (los avisos y la celda de día abren las actividades de una agenda por su código).
INSERT INTO dbSCHEDULE_CONFIG (ID, CODE, DESCRIPTION) VALUES (1, 'GENERAL', 'Agenda general') ON CONFLICT (ID) DO NOTHING;
