-- Lo que lee de la base del sistema (esquema espirit) la carga de percepciones/deducciones MigracionPerDeduc (017,
-- clave 01, frmPrincipal.btnAceptar) al validar la hoja [Hoja1$] con su SQL en línea:
--   dbENC49  conceptos vigentes (cve95 = 'V'), con la clave de referencia cruzada y los topes de Cap1..Cap3
--   dbENC77 t JOIN dbENC78 e ON t.num77 = e.NUM_DOC JOIN dbENC73 n ON t.num75 = n.NUM_DOC
--            trabajadores de la empresa (t.cve340), activos (t.cve343 / e.cve121 = 'SI', e.omite_calculo = 0)
--            y del tipo de nómina (n.cve116)
-- dbENC49 es de db/031_capturas.sql, dbENC77 de db/030_espirit.sql y dbENC73 / dbENC77.num75 de db/060_reloj.sql:
-- aquí sólo se agregan las columnas que faltan y dbENC78. Se numera 061 para cargarse después de esos archivos.
-- Lo que escribe Form2 (Importar) según "Cargar en": Nomina -> dbTRABNOMI_ACT (db/067; sin tipo de nómina en el
-- INSERT: trabnomi_act_nomina_ le pone el del trabajador en ese periodo de la empresa), Confronta -> dbCONFRONTA (la
-- vacía antes), Temporal -> dtREVERSA_NOM (borra antes la empresa y el periodo); los conceptos fijos (dbENC49.cve97 =
-- 'B') también en dbNOMCAPTURAS; lee dbDET77 (periodos del trabajador). Con "Importes (Historicos)" y Nomina,
-- sp_percdeduc_creadt_(@cveempresa, @cveperiodo, @cvetrabajador, @cveconcepto) pasa el renglón a la tabla del periodo
-- dt<periodo>NOMI (la crea como dbTRABNOMI_ACT si no existe).
-- Procedimientos de 014 que la pantalla llama al abrir y al cambiar de empresa:
--   sp_GRL_GetClavePerfilUsuario_(@USUARIO) -> CLAVE_PERFIL  (CLS_PARAMETROS.GetClavePerfilUsuario; sin perfiles en la
--       base no regresa renglón y el código toma "000": se revisan los topes de dbENC49)
--   sp_GetBloqueoByPantalla_(@CVE_EMP, @CVE_PAN) -> BLOQUEO  (CLS_CATALOGOS.GetBloqueoByPantalla; sin renglón la
--       pantalla no está bloqueada)
-- Datos iniciales: los conceptos sembrados (y los que se agreguen sin decirlo) quedan vigentes, sin referencia cruzada
-- ni tope (0 = sin tope); cada trabajador sembrado tiene su registro de nómina dbENC78 (activo si el trabajador lo está)
-- y su registro dbENC73 con la nómina 1.
SET search_path = espirit, compat, public;

ALTER TABLE dbENC49 ADD COLUMN IF NOT EXISTS cve95 citext NULL DEFAULT 'V';
ALTER TABLE dbENC49 ADD COLUMN IF NOT EXISTS ref_cruzada citext NULL;
ALTER TABLE dbENC49 ADD COLUMN IF NOT EXISTS TopeCap1 float NULL DEFAULT 0;
ALTER TABLE dbENC49 ADD COLUMN IF NOT EXISTS TopeCap2 float NULL DEFAULT 0;
ALTER TABLE dbENC49 ADD COLUMN IF NOT EXISTS TopeCap3 float NULL DEFAULT 0;

ALTER TABLE dbENC77 ADD COLUMN IF NOT EXISTS num77 int NULL;

CREATE TABLE IF NOT EXISTS dbENC78 (
    NUM_DOC        int NOT NULL PRIMARY KEY,
    cve121         citext NULL,
    omite_calculo  int NOT NULL DEFAULT 0,
    fha153 timestamp, txt155 citext, txt156 citext, txt157 citext, fha535 timestamp, txt536 citext, txt537 citext,
    tipo_sangre citext, puntuacion float, beneficiario1 citext, porcentaje1 float, beneficiario2 citext, porcentaje2 float,
    beneficiario3 citext, porcentaje3 float, beneficiario4 citext, porcentaje4 float, vencimiento_fm2 timestamp,
    desplazado int, vig_tarjeta citext, correo_electronico citext,
    tarjeta_salud timestamp NULL, vencimiento_fm3 timestamp NULL, induccion citext NULL
);

UPDATE dbENC49 SET cve95 = 'V', TopeCap1 = 0, TopeCap2 = 0, TopeCap3 = 0 WHERE cve95 IS NULL;

INSERT INTO dbENC78 (NUM_DOC, cve121, omite_calculo)
SELECT t.NUM_DOC, t.cve343, 0 FROM dbENC77 t
WHERE t.NUM_DOC IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbENC78 e WHERE e.NUM_DOC = t.NUM_DOC);
UPDATE dbENC77 SET num77 = NUM_DOC WHERE num77 IS NULL;

-- Datos de RH (dbENC76, de db/060) de los trabajadores sembrados, que lee CLS_TRABAJADOR.GetTrabajadorDatosRh (el
-- kárdex de TORVIRIO clave 33 muestra su domicilio).
INSERT INTO dbENC76 (NUM_DOC, txt134, txt135, txt136, txt137, txt138, num81, txt143, fha146)
SELECT t.NUM_DOC, x.calle, x.numero, 'CENTRO', 'MONTERREY', 'NUEVO LEON', 64000, x.sexo, x.nac::timestamp
  FROM dbENC77 t JOIN (VALUES ('0001', 'MORELOS', '120', 'M', '1980-01-01'), ('0002', 'HIDALGO', '45', 'F', '1985-02-02'),
                              ('0003', 'JUAREZ', '7', 'M', '1990-03-03')) x(clave, calle, numero, sexo, nac) ON x.clave = t.cve107
 WHERE t.num76 IS NULL AND NOT EXISTS (SELECT 1 FROM dbENC76 r WHERE r.NUM_DOC = t.NUM_DOC);
UPDATE dbENC77 t SET num76 = t.NUM_DOC WHERE t.num76 IS NULL AND EXISTS (SELECT 1 FROM dbENC76 r WHERE r.NUM_DOC = t.NUM_DOC);

INSERT INTO dbENC73 (NUM_DOC, cve116)
SELECT t.NUM_DOC, '1' FROM dbENC77 t
 WHERE t.num75 IS NULL AND t.NUM_DOC IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbENC73 n WHERE n.NUM_DOC = t.NUM_DOC);
UPDATE dbENC77 t SET num75 = t.NUM_DOC WHERE t.num75 IS NULL AND EXISTS (SELECT 1 FROM dbENC73 n WHERE n.NUM_DOC = t.NUM_DOC);

CREATE OR REPLACE FUNCTION sp_GRL_GetClavePerfilUsuario_(usuario citext)
RETURNS TABLE (clave_perfil citext)
LANGUAGE sql STABLE AS $f$
    SELECT NULL::citext WHERE false
$f$;

CREATE OR REPLACE FUNCTION sp_GetBloqueoByPantalla_(cve_emp citext, cve_pan citext)
RETURNS TABLE (bloqueo citext)
LANGUAGE sql STABLE AS $f$
    SELECT NULL::citext WHERE false
$f$;

CREATE TABLE IF NOT EXISTS dbCONFRONTA (
    id               int GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    CLAVE_PERIODO citext NOT NULL, CLAVE_TRABAJADOR citext NOT NULL, CLAVE_CONCEPTO citext NOT NULL, clave_empresa citext NOT NULL,
    CAP1 float NOT NULL DEFAULT 0, CAP2 float NOT NULL DEFAULT 0, CAP3 float NOT NULL DEFAULT 0, TOTAL float NOT NULL DEFAULT 0,
    CAPTURADO int NOT NULL DEFAULT 0, ESTATUS citext NOT NULL DEFAULT '', SALDO float NOT NULL DEFAULT 0,
    ID_PRESTAMO int NOT NULL DEFAULT 0, CALCULADO citext NOT NULL DEFAULT '', EXENTO float NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS dtREVERSA_NOM (
    id               int GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    CLAVE_PERIODO citext NOT NULL, CLAVE_TRABAJADOR citext NOT NULL, CLAVE_CONCEPTO citext NOT NULL, clave_empresa citext NOT NULL,
    CAP1 float NOT NULL DEFAULT 0, CAP2 float NOT NULL DEFAULT 0, CAP3 float NOT NULL DEFAULT 0, TOTAL float NOT NULL DEFAULT 0,
    CAPTURADO int NOT NULL DEFAULT 0, ESTATUS citext NOT NULL DEFAULT '', SALDO float NOT NULL DEFAULT 0,
    ID_PRESTAMO int NOT NULL DEFAULT 0, EXENTO float NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS dbNOMCAPTURAS (
    CLAVE_EMPRESA citext NOT NULL, CLAVE_TRABAJADOR citext NOT NULL, CLAVE_CONCEPTO citext NOT NULL,
    CAP1 float NOT NULL DEFAULT 0, CAP2 float NOT NULL DEFAULT 0, CAP3 float NOT NULL DEFAULT 0,
    PRIMARY KEY (CLAVE_EMPRESA, CLAVE_TRABAJADOR, CLAVE_CONCEPTO)
);
CREATE TABLE IF NOT EXISTS dbDET77 (
    idDet int GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    NUM_DOC int NOT NULL,
    cve232  citext NULL,
    num124  float NULL
);

-- Tipo de nómina de un movimiento que llega sin él: el del trabajador si la empresa tiene ese periodo en su nómina,
-- si no la primera nómina de la empresa con ese periodo.
CREATE OR REPLACE FUNCTION trabnomi_act_nomina_()
RETURNS trigger
LANGUAGE plpgsql AS $f$
BEGIN
    IF NEW.CLAVE_NOMINA IS NULL THEN
        SELECT e.cve63 INTO NEW.CLAVE_NOMINA
          FROM dbENC46 e JOIN dbDET46 d ON d.NUM_DOC = e.NUM_DOC
         WHERE e.clave_empresa = NEW.clave_empresa AND d.cve64 = NEW.CLAVE_PERIODO
         ORDER BY (e.cve63 = (SELECT n.cve116 FROM dbENC77 t JOIN dbENC73 n ON n.NUM_DOC = t.num75
                               WHERE t.cve107 = NEW.CLAVE_TRABAJADOR AND t.cve340 = NEW.clave_empresa LIMIT 1)) DESC, e.cve63
         LIMIT 1;
        NEW.CLAVE_NOMINA := COALESCE(NEW.CLAVE_NOMINA, '');
    END IF;
    RETURN NEW;
END
$f$;

CREATE OR REPLACE FUNCTION sp_percdeduc_creadt_(cveempresa citext, cveperiodo citext, cvetrabajador citext, cveconcepto citext)
RETURNS void
LANGUAGE plpgsql AS $f$
DECLARE
    tabla text := lower('dt' || trim(cveperiodo) || 'NOMI');
BEGIN
    IF trim(cveperiodo) !~ '^[0-9A-Za-z]+$' THEN
        RAISE EXCEPTION 'Periodo no válido: %', cveperiodo;
    END IF;
    EXECUTE format('CREATE TABLE IF NOT EXISTS %I (LIKE dbTRABNOMI_ACT INCLUDING DEFAULTS)', tabla);
    EXECUTE format('DELETE FROM %I WHERE clave_empresa = $1 AND CLAVE_PERIODO = $2 AND CLAVE_TRABAJADOR = $3 AND CLAVE_CONCEPTO = $4', tabla)
        USING cveempresa, cveperiodo, cvetrabajador, cveconcepto;
    EXECUTE format('INSERT INTO %I SELECT * FROM dbTRABNOMI_ACT WHERE clave_empresa = $1 AND CLAVE_PERIODO = $2 '
                   'AND CLAVE_TRABAJADOR = $3 AND CLAVE_CONCEPTO = $4', tabla)
        USING cveempresa, cveperiodo, cvetrabajador, cveconcepto;
END
$f$;
