-- Lo que piden a la base del sistema (esquema espirit) los programas de reportes REPORTES (068), REPRH (069) y
-- REP_BRISAVAN (062) a través de sus controles de prefiltro CTRL_PREFILTRO / CTRL_PREFILTRO2 (062): los catálogos
-- de empresas, sucursales, departamentos, centros de costo, puestos y tipos de trabajador.
-- Books de catálogo que el código nombra (062 NR850012: "select cve as Clave, txt as Descripcion from ..."):
--   dbENC102 empresas (cve153, txt204; 030)     dbENC7 sucursales (cve16 clave, txt12 nombre)
--   dbENC2   departamentos (cve3, txt2)         dbENC1 centros de costo (cve1, txt1)
--   dbENC5   puestos (cve10, txt6; 030)         dbENC4 tipos de trabajador / factores (cve6, txt4)
-- Los trabajadores (dbENC77) los nombran en cve340 empresa, cve111 sucursal, cve109 depto, cve342 centro,
-- cve110 puesto y cve329 tipo de trabajador. Las sucursales y los demás llevan clave_empresa como dbENC5.
-- Columnas de resultado como las leen los controles: CLAVE_COMPANIA / nombre_compania, CLAVE_SUCURSAL /
-- nombre_sucursal (con su CLAVE_COMPANIA, que filtra la lista por empresa), CLAVE_DEPTO, CLAVE_CENTRO,
-- CLAVE_PUESTO, CLAVE_FACTOR y clave_nombre ("clave - nombre") en todos.
-- Procedimientos:
--   sp_GRL_CatalogoCompanias_()                   (CLS_CATALOGOS.GetCatologoCompanias)
--   sp_GRL_CatalogoTiposTrabajador_()             (CLS_CATALOGOS.GetCatalogoTipoTrabajador)
--   sp_CLS_CATALOGOS_GetCatalogoSucursales_()     (014 CLS_CATALOGOS.GetCatalogoSucursales)
--   sp_CLS_CATALOGOS_GetCatalogoDepartamentos_()  (014 CLS_CATALOGOS.GetCatalogoDepartamentos)
--   sp_CLS_CATALOGOS_GetCatalogoCentrosCosto_()   (014 CLS_CATALOGOS.GetCatalogoCentrosCosto)
--   sp_CLS_CATALOGOS_GetCatalogoPuestos_()        (014 CLS_CATALOGOS.GetCatalogoPuestos)
-- y las listas de trabajadores de las ayudas (F4) de los reportes (062 NC290011, NR8D0011, NR9K0011, NR9X0010,
-- NRMP0010; 014 CLS_TRABAJADOR y CLS_CATALOGOS): CLAVE_TRABAJADOR, nombre_completo y los campos del kardex.
--   sp_GRL_GetTrabajadoresTodos_()      todos       sp_GRL_GetTrabajadoresVigentes_()   cve343 = 'SI'
--   sp_GRL_GetTrabajadoresNoActivos_()  cve343 <> 'SI'
SET search_path = espirit, compat, public;

CREATE TABLE IF NOT EXISTS dbENC7 (
    CVE_ENC       int NOT NULL PRIMARY KEY,
    CVE_BLOQ      int NULL,
    NUM_DOC       int NULL,
    FHA_ALTA      timestamp NULL,
    FHA_CAMBIO    timestamp NULL,
    USUARIO       citext NULL,
    cve16         citext NULL,
    txt12         citext NULL,
    clave_empresa citext NULL,
    -- Lo demás que captura la pantalla de sucursales (CAPTURAS clave 58, NC580011; db/033_capturas_pantallas.sql):
    txt318 citext NOT NULL DEFAULT '', txt389 citext NOT NULL DEFAULT '', txt317 citext NOT NULL DEFAULT '',
    txt316 citext NOT NULL DEFAULT '', txt315 citext NOT NULL DEFAULT '', txt314 citext NOT NULL DEFAULT '',
    num148 float NOT NULL DEFAULT 0, num149 float NOT NULL DEFAULT 0, num150 float NOT NULL DEFAULT 0,
    num151 float NOT NULL DEFAULT 0, num146 float NOT NULL DEFAULT 0, txt13 citext NOT NULL DEFAULT '',
    NOMCOMERCIAL citext NOT NULL DEFAULT '', REPRESENTANTE1 citext NOT NULL DEFAULT '', OCUPACION1 citext NOT NULL DEFAULT '',
    REPRESENTANTE2 citext NOT NULL DEFAULT '', OCUPACION2 citext NOT NULL DEFAULT '', subclave citext NOT NULL DEFAULT '',
    SERIE_TIMBRADO citext NOT NULL DEFAULT '', ID_RECIBONET float NOT NULL DEFAULT 0, CLAVE_STPS citext NOT NULL DEFAULT '',
    RECIBONET int NOT NULL DEFAULT 0, AUDITANET int NOT NULL DEFAULT 0, GUARDATA int NOT NULL DEFAULT 0,
    COMMAN float NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS dbENC2 (
    CVE_ENC       int NOT NULL PRIMARY KEY,
    CVE_BLOQ      int NULL,
    NUM_DOC       int NULL,
    FHA_ALTA      timestamp NULL,
    FHA_CAMBIO    timestamp NULL,
    USUARIO       citext NULL,
    cve3          citext NULL,
    txt2          citext NULL,
    clave_empresa citext NULL
);

CREATE TABLE IF NOT EXISTS dbENC1 (
    CVE_ENC       int NOT NULL PRIMARY KEY,
    CVE_BLOQ      int NULL,
    NUM_DOC       int NULL,
    FHA_ALTA      timestamp NULL,
    FHA_CAMBIO    timestamp NULL,
    USUARIO       citext NULL,
    cve1          citext NULL,
    txt1          citext NULL,
    clave_empresa citext NULL
);

-- Un book creado antes con el mismo número (p. ej. el book de prueba de tests/MINETRA_Tests.vb, que toma el id 1)
-- deja dbENC1 sin estas columnas: se agregan si faltan.
ALTER TABLE dbENC1 ADD COLUMN IF NOT EXISTS cve1 citext, ADD COLUMN IF NOT EXISTS txt1 citext,
                   ADD COLUMN IF NOT EXISTS clave_empresa citext;

CREATE TABLE IF NOT EXISTS dbENC4 (
    CVE_ENC       int NOT NULL PRIMARY KEY,
    CVE_BLOQ      int NULL,
    NUM_DOC       int NULL,
    FHA_ALTA      timestamp NULL,
    FHA_CAMBIO    timestamp NULL,
    USUARIO       citext NULL,
    cve6          citext NULL,
    txt4          citext NULL,
    clave_empresa citext NULL
);

CREATE OR REPLACE FUNCTION sp_GRL_CatalogoCompanias_()
RETURNS TABLE (clave_compania citext, nombre_compania citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT e.cve153, e.txt204, e.cve153 || ' - ' || e.txt204 FROM dbENC102 e ORDER BY e.cve153
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoSucursales_()
RETURNS TABLE (clave_sucursal citext, nombre_sucursal citext, clave_compania citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT s.cve16, s.txt12, s.clave_empresa, s.cve16 || ' - ' || s.txt12 FROM dbENC7 s ORDER BY s.clave_empresa, s.cve16
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoDepartamentos_()
RETURNS TABLE (clave_depto citext, descripcion citext, clave_compania citext, clave_nombre citext, nombre_depto citext)
LANGUAGE sql STABLE AS $f$
    SELECT d.cve3, d.txt2, d.clave_empresa, d.cve3 || ' - ' || d.txt2, d.txt2 FROM dbENC2 d ORDER BY d.cve3
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoCentrosCosto_()
RETURNS TABLE (clave_centro citext, descripcion citext, clave_compania citext, clave_nombre citext, nombre_centro citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.cve1, c.txt1, c.clave_empresa, c.cve1 || ' - ' || c.txt1, c.txt1 FROM dbENC1 c WHERE c.cve1 IS NOT NULL ORDER BY c.cve1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoPuestos_()
RETURNS TABLE (clave_puesto citext, descripcion citext, clave_compania citext, clave_nombre citext, nombre_puesto citext)
LANGUAGE sql STABLE AS $f$
    SELECT p.cve10, p.txt6, p.clave_empresa, p.cve10 || ' - ' || p.txt6, p.txt6 FROM dbENC5 p ORDER BY p.cve10
$f$;

CREATE OR REPLACE FUNCTION sp_GRL_CatalogoTiposTrabajador_()
RETURNS TABLE (clave_factor citext, descripcion citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT f.cve6, f.txt4, f.cve6 || ' - ' || f.txt4 FROM dbENC4 f ORDER BY f.cve6
$f$;

-- Datos iniciales: los catálogos que nombran los trabajadores de 030 (sucursal MTY, depto ADM, centro CC01,
-- tipo CONFIANZA) de la empresa 001, una sucursal de la 002 y los de la 004 de 065_reportes_nomina.sql (TRC, VTA,
-- CC40, SINDICALIZADO). MTY timbra con el proyecto 1 de ReciboNET (bin/Projects.xml: esta instalación).
INSERT INTO dbENC7 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve16, txt12, clave_empresa, ID_RECIBONET) VALUES
    (1, 1, '2026-01-01', 'ADMIN', 'MTY', 'MONTERREY', '001', 1),
    (2, 2, '2026-01-01', 'ADMIN', 'GDL', 'GUADALAJARA', '002', 0),
    (6501, 6501, '2026-01-01', 'ADMIN', 'TRC', 'TORREON', '004', 0)
ON CONFLICT DO NOTHING;

INSERT INTO dbENC2 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve3, txt2, clave_empresa) VALUES
    (1, 1, '2026-01-01', 'ADMIN', 'ADM', 'ADMINISTRACION', '001'),
    (6501, 6501, '2026-01-01', 'ADMIN', 'VTA', 'VENTAS', '004')
ON CONFLICT DO NOTHING;

-- dbENC1 puede traer ya renglones de otro book con el mismo número: el centro va con el siguiente CVE_ENC libre.
INSERT INTO dbENC1 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve1, txt1, clave_empresa)
SELECT COALESCE(MAX(CVE_ENC), 0) + 1, COALESCE(MAX(CVE_ENC), 0) + 1, '2026-01-01', 'ADMIN', 'CC01', 'OFICINAS GENERALES', '001'
  FROM dbENC1
HAVING NOT EXISTS (SELECT 1 FROM dbENC1 WHERE cve1 = 'CC01');
INSERT INTO dbENC1 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve1, txt1, clave_empresa)
SELECT COALESCE(MAX(CVE_ENC), 0) + 1, COALESCE(MAX(CVE_ENC), 0) + 1, '2026-01-01', 'ADMIN', 'CC40', 'PISO DE VENTAS', '004'
  FROM dbENC1
HAVING NOT EXISTS (SELECT 1 FROM dbENC1 WHERE cve1 = 'CC40');

INSERT INTO dbENC4 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve6, txt4, clave_empresa) VALUES
    (1, 1, '2026-01-01', 'ADMIN', 'CONFIANZA', 'PERSONAL DE CONFIANZA', '001'),
    (6501, 6501, '2026-01-01', 'ADMIN', 'SINDICALIZADO', 'PERSONAL SINDICALIZADO', '004')
ON CONFLICT DO NOTHING;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadoresTodos_()
RETURNS TABLE (clave_trabajador citext, nombre_completo citext, cve107 citext, txt91 citext, txt92 citext,
               txt93 citext, clave_compania citext, clave_sucursal citext, clave_depto citext, activo citext)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve107, concat_ws(' ', t.txt91, t.txt92, t.txt93)::citext, t.cve107, t.txt91, t.txt92, t.txt93,
           t.cve340, t.cve111, t.cve109, t.cve343
      FROM dbENC77 t
     ORDER BY t.cve107
$f$;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadoresVigentes_()
RETURNS TABLE (clave_trabajador citext, nombre_completo citext, cve107 citext, txt91 citext, txt92 citext,
               txt93 citext, clave_compania citext, clave_sucursal citext, clave_depto citext, activo citext)
LANGUAGE sql STABLE AS $f$
    SELECT * FROM sp_GRL_GetTrabajadoresTodos_() t WHERE t.activo = 'SI'
$f$;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadoresNoActivos_()
RETURNS TABLE (clave_trabajador citext, nombre_completo citext, cve107 citext, txt91 citext, txt92 citext,
               txt93 citext, clave_compania citext, clave_sucursal citext, clave_depto citext, activo citext)
LANGUAGE sql STABLE AS $f$
    SELECT * FROM sp_GRL_GetTrabajadoresTodos_() t WHERE t.activo IS DISTINCT FROM 'SI'
$f$;
