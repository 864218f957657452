-- Lo que piden a la base del sistema (esquema espirit) las pantallas de catálogo de CAPTURAS (007) que abren las
-- claves del menú 51 (conceptos NC510011), 52 (frecuencias de pago NC520011 y sus diálogos NC450011, NC52A011,
-- NC520012), 55 (documentos varios NC550010), 56 (empresas NC560011), 57 (registros patronales NC570011),
-- 58 (sucursales NC580011), 59 (parámetros NC410012), los logos NC440011 y las requisiciones de personal NC820010.
-- Las tablas de los books ya existen en otros archivos (dbENC102 empresas en 030, dbENC7 sucursales en 068,
-- dbENC128 registros patronales en 080, dbENC46/dbDET46 tipos de nómina y periodos en 030, dbENC49 conceptos en
-- 031): sus columnas nuevas van en su CREATE TABLE, con los nombres de los FieldNames de GarreVel (020) o, si
-- ninguno las nombra, con el nombre que lee la pantalla. Las tablas que sólo usan estas pantallas van aquí.
-- Los parámetros llegan como texto (el código manda cadenas): los numéricos se convierten con NULLIF(x, '').
-- Las pantallas leen cada columna con IIf(Not IsDBNull(c), CType(c, String), ""), que evalúa las dos ramas: las
-- lecturas regresan '' y 0 en lugar de NULL.
-- Este archivo carga antes que 068 y 080 (orden de nombre): los cuerpos de las funciones no se revisan al crearlas.
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

-- ---------------------------------------------------------------------------------------------------------
-- Registros patronales (clave 57, NC570011; dbENC128): cve13 registro, txt8 nombre, txt10 actividad, txt323 calle,
-- txt324 colonia, txt320 población, txt321 municipio, txt322 estado, num154 código postal, txt330..txt332
-- teléfonos, txt11 representante, txt319 ocupación, txt9 guía magnética, cve14 zona, txt329 clase, num156 riesgo.
-- ---------------------------------------------------------------------------------------------------------
-- @CLAVE_REGPAT vacía: todos (la validación de clave repetida busca en todos).
CREATE OR REPLACE FUNCTION sp_CAT_GetRegPatronal_(clave_regpat citext DEFAULT '')
RETURNS TABLE (cve13 citext, txt8 citext, txt10 citext, txt323 citext, txt324 citext, txt320 citext, txt321 citext,
    txt322 citext, num154 float, txt330 citext, txt331 citext, txt332 citext, txt11 citext, txt319 citext, txt9 citext,
    cve14 citext, txt329 citext, num156 float)
LANGUAGE sql STABLE AS $f$
    SELECT r.cve13, COALESCE(r.txt8, ''), COALESCE(r.txt10, ''), COALESCE(r.txt323, ''), COALESCE(r.txt324, ''),
           COALESCE(r.txt320, ''), COALESCE(r.txt321, ''), COALESCE(r.txt322, ''), COALESCE(r.num154, 0),
           COALESCE(r.txt330, ''), COALESCE(r.txt331, ''), COALESCE(r.txt332, ''), COALESCE(r.txt11, ''),
           COALESCE(r.txt319, ''), COALESCE(r.txt9, ''), COALESCE(r.cve14, ''), COALESCE(r.txt329, ''), COALESCE(r.num156, 0)
      FROM dbENC128 r WHERE COALESCE($1, '') = '' OR r.cve13 = $1 ORDER BY r.cve13
$f$;

-- El combo de registros patronales de la sucursal (NC580011): clave y "clave - nombre".
CREATE OR REPLACE FUNCTION sp_CAT_GetRegPatronalSuc_()
RETURNS TABLE (cve13 citext, descripcion citext)
LANGUAGE sql STABLE AS $f$
    SELECT r.cve13, r.cve13 || ' - ' || COALESCE(r.txt8, '') FROM dbENC128 r ORDER BY r.cve13
$f$;

-- Alta o cambio (por cve13).
CREATE OR REPLACE FUNCTION sp_CAT_ActualizaRegPatronal_(clave_regpat citext, descripcion citext, actividad citext,
    calle citext, colonia citext, poblacion citext, municipio citext, estado citext, cp citext, telefono1 citext,
    telefono2 citext, telefono3 citext, representante citext, ocupacion citext, guia citext, zona citext,
    clase citext, riesgo citext, usuario citext)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
BEGIN
    UPDATE dbENC128 SET txt8 = descripcion, txt10 = actividad, txt323 = calle, txt324 = colonia, txt320 = poblacion,
           txt321 = municipio, txt322 = estado, num154 = NULLIF(cp, '')::float, txt330 = telefono1,
           txt331 = telefono2, txt332 = telefono3, txt11 = representante, txt319 = ocupacion, txt9 = guia,
           cve14 = zona, txt329 = clase, num156 = NULLIF(riesgo, '')::float, FHA_CAMBIO = now(), USUARIO = usuario
     WHERE cve13 = clave_regpat;
    IF NOT FOUND THEN
        INSERT INTO dbENC128 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve13, txt8, txt10, txt323, txt324, txt320, txt321,
               txt322, num154, txt330, txt331, txt332, txt11, txt319, txt9, cve14, txt329, num156)
        SELECT COALESCE(MAX(CVE_ENC), 0) + 1, COALESCE(MAX(CVE_ENC), 0) + 1, now(), usuario, clave_regpat, descripcion,
               actividad, calle, colonia, poblacion, municipio, estado, NULLIF(cp, '')::float, telefono1, telefono2,
               telefono3, representante, ocupacion, guia, zona, clase, NULLIF(riesgo, '')::float
          FROM dbENC128;
    END IF;
END
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Empresas (clave 56, NC560011; dbENC102 de 030 con las columnas que captura la pantalla) y los catálogos de sus
-- combos: perfiles (dbPERFILES), grupos empresariales (dbGRUPOS), origen del recurso y régimen fiscal del SAT
-- (dbORIGENRECURSOS, dbREGIMENFISCALSAT; los catálogos fijos que nombra el instalador de 014) y bancos
-- (dbCAT_BANCOS, del ABC de trabajadores). Logos de empresa y sucursal (NC440011): dbCOMPANIA_LOGO.
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbPERFILES (
    CLAVE       citext NOT NULL PRIMARY KEY,
    DESCRIPCION citext NOT NULL DEFAULT ''
);
CREATE TABLE IF NOT EXISTS dbGRUPOS (
    CLAVE  citext NOT NULL PRIMARY KEY,
    NOMBRE citext NOT NULL DEFAULT ''
);
CREATE TABLE IF NOT EXISTS dbORIGENRECURSOS (
    CLAVE       citext NOT NULL PRIMARY KEY,
    DESCRIPCION citext NOT NULL DEFAULT ''
);
CREATE TABLE IF NOT EXISTS dbREGIMENFISCALSAT (
    CLAVE       citext NOT NULL PRIMARY KEY,
    DESCRIPCION citext NOT NULL DEFAULT ''
);
CREATE TABLE IF NOT EXISTS dbCOMPANIA_LOGO (
    CLAVE_COMPANIA  citext NOT NULL,
    nombre_compania citext NOT NULL DEFAULT '',
    CLAVE_SUCURSAL  citext NOT NULL DEFAULT '',
    nombre_sucursal citext NOT NULL DEFAULT '',
    logo            bytea NULL,
    PRIMARY KEY (CLAVE_COMPANIA, CLAVE_SUCURSAL)
);

CREATE OR REPLACE FUNCTION sp_CAT_GetPerfiles_(clave_perfil citext DEFAULT '')
RETURNS TABLE (clave citext, descripcion citext)
LANGUAGE sql STABLE AS $f$
    SELECT p.CLAVE, p.DESCRIPCION FROM dbPERFILES p WHERE COALESCE($1, '') = '' OR p.CLAVE = $1 ORDER BY p.CLAVE
$f$;

CREATE OR REPLACE FUNCTION sp_CAT_GetGrupos_(clave_grupo citext DEFAULT '')
RETURNS TABLE (clave citext, nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT g.CLAVE, g.NOMBRE FROM dbGRUPOS g WHERE COALESCE($1, '') = '' OR g.CLAVE = $1 ORDER BY g.CLAVE
$f$;

CREATE OR REPLACE FUNCTION sp_CAT_GetOrigenRecursos_()
RETURNS TABLE (clave citext, descripcion citext)
LANGUAGE sql STABLE AS $f$ SELECT o.CLAVE, o.DESCRIPCION FROM dbORIGENRECURSOS o ORDER BY o.CLAVE $f$;

CREATE OR REPLACE FUNCTION sp_CAT_GetRegimenFiscalSAT_()
RETURNS TABLE (clave citext, descripcion citext)
LANGUAGE sql STABLE AS $f$ SELECT r.CLAVE, r.CLAVE || ' - ' || r.DESCRIPCION FROM dbREGIMENFISCALSAT r ORDER BY r.CLAVE $f$;

CREATE OR REPLACE FUNCTION sp_CAT_GetCatalogoBancos_()
RETURNS TABLE (clave citext, nombre citext)
LANGUAGE sql STABLE AS $f$ SELECT b.clave, b.nombre FROM dbCAT_BANCOS b ORDER BY b.clave $f$;

-- @CLAVE_COMPANIA vacía: todas (la validación de clave repetida busca en todas).
CREATE OR REPLACE FUNCTION sp_CAT_GetEmpresas_(clave_compania citext DEFAULT '')
RETURNS TABLE (cve153 citext, txt204 citext, txt205 citext, txt206 citext, txt207 citext, txt208 citext, txt209 citext,
    txt210 citext, txt211 citext, txt212 citext, txt213 citext, txt214 citext, txt215 citext, txt216 citext, txt217 citext,
    txt218 citext, representante citext, ocupacion citext, clave_perfil citext, banco citext, clave_grupo citext,
    clave_banco citext, clave_sucursal citext, clave_gestora citext, clave_prod_vales citext, sucursal_kit citext,
    numero_contrato citext, numero_cliente citext, cuenta_cargo citext, clave_prod_nomina citext, preferencia citext,
    cuenta_concentradora citext, cuenta_iva citext, iva float, banco_fa citext, contrato_fa citext, subcontrato_fa citext,
    nombre_corto citext, prefijo citext, replica_cat citext, origen_recurso citext, regimen_sat citext, cc_aplica int,
    cc_aplicadiasig int, cc_aplicafinsem int, cc_lun int, cc_mar int, cc_mie int, cc_jue int, cc_vie int, cc_sab int,
    cc_dom int, cc_horaini timestamp, cc_horafin timestamp, clave_automatica int, actividad citext, aplica_crp citext,
    ps_fiscal citext, aplica_uma citext, aplica_segmento citext, aplica_empleados citext, aplica_dev_isr citext,
    aplica_cobro_subs citext, respeta_cvetrab citext, ceros_cvetrab citext, digitos_cvetrab int, blqbaja citext,
    comman float)
LANGUAGE sql STABLE AS $f$
    SELECT e.cve153, COALESCE(e.txt204, ''), COALESCE(e.txt205, ''), e.txt206, e.txt207, e.txt208, e.txt209, e.txt210,
           e.txt211, e.txt212, e.txt213, e.txt214, e.txt215, e.txt216, e.txt217, e.txt218, e.REPRESENTANTE, e.OCUPACION,
           e.clave_perfil, e.banco, e.clave_grupo, e.clave_banco, e.clave_sucursal, e.clave_gestora, e.clave_prod_vales,
           e.sucursal_kit, e.numero_contrato, e.numero_cliente, e.cuenta_cargo, e.clave_prod_nomina, e.preferencia,
           e.CUENTA_CONCENTRADORA, e.CUENTA_IVA, e.IVA, e.banco_fa, e.contrato_fa, e.subcontrato_fa, e.NOMBRE_CORTO,
           e.PREFIJO, e.REPLICA_CAT, e.ORIGEN_RECURSO, e.REGIMEN_SAT, e.CC_APLICA, e.CC_APLICADIASIG, e.CC_APLICAFINSEM,
           e.CC_LUN, e.CC_MAR, e.CC_MIE, e.CC_JUE, e.CC_VIE, e.CC_SAB, e.CC_DOM, e.CC_HORAINI, e.CC_HORAFIN,
           e.CLAVE_AUTOMATICA, e.ACTIVIDAD, e.APLICA_CRP, e.PS_FISCAL, e.APLICA_UMA, e.APLICA_SEGMENTO, e.APLICA_EMPLEADOS,
           e.APLICA_DEV_ISR, e.APLICA_COBRO_SUBS, e.RESPETA_CVETRAB, e.CEROS_CVETRAB, e.DIGITOS_CVETRAB, e.BLQBAJA, e.COMMAN
      FROM dbENC102 e WHERE e.cve153 IS NOT NULL AND (COALESCE($1, '') = '' OR e.cve153 = $1) ORDER BY e.cve153
$f$;

-- Alta o cambio (por cve153). Las casillas (bit) se guardan como 0/1; las horas "HH:mm" del horario, como fecha y hora
-- del 1900-01-01 (la pantalla las vuelve a poner en un DateTimePicker).
CREATE OR REPLACE FUNCTION sp_CAT_ActualizaEmpresas_(clave_compania citext, descripcion citext, rfc citext, calle citext,
    colonia citext, poblacion citext, municipio citext, estado citext, cp citext, telefono1 citext, telefono2 citext,
    telefono3 citext, representante citext, ocupacion citext, regfonacot citext, reginfonavit citext, regsiem citext,
    regestatal citext, cveperfil citext, usuario citext, cvebanco citext, clave_grupo citext, cvebancobanco citext,
    cvesucursal citext, cveoficinagestora citext, cveprodvales citext, sucursalkit citext, numcontratobanco citext,
    numclientebanco citext, numcuentabanco citext, cveprodnomina citext, darpreferencia citext, ctaconcentradora citext,
    ctaiva citext, iva float, cvebancofa citext, contratofa citext, subcontratofa citext, nombrecorto citext,
    prefijo citext, replicacat citext, aplicacc boolean, aplicadiasig boolean, aplicafinsem boolean, luncc boolean,
    marcc boolean, miecc boolean, juecc boolean, viecc boolean, sabcc boolean, domcc boolean, horainicio citext,
    horafinal citext, cveauto boolean, actividad citext, origenrecurso citext, regimenfiscal citext, aplicacrp citext,
    aplicapsf citext, aplicauma citext, segmento citext, aplica_empleados citext, aplicadevisr citext, numdigitos int,
    asigna citext, ceros citext, comman float, bloqbaja citext, aplicacobrosubs citext)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE
    enc int;
BEGIN
    SELECT e.CVE_ENC INTO enc FROM dbENC102 e WHERE e.cve153 = clave_compania;
    IF enc IS NULL THEN
        SELECT COALESCE(MAX(e.CVE_ENC), 0) + 1 INTO enc FROM dbENC102 e;
        INSERT INTO dbENC102 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve153) VALUES (enc, enc, now(), usuario, clave_compania);
    END IF;
    UPDATE dbENC102 SET txt204 = descripcion, txt205 = rfc, txt206 = calle, txt207 = colonia, txt208 = poblacion,
           txt209 = municipio, txt210 = estado, txt211 = cp, txt212 = telefono1, txt213 = telefono2, txt214 = telefono3,
           REPRESENTANTE = representante, OCUPACION = ocupacion, txt215 = regfonacot, txt216 = reginfonavit,
           txt217 = regsiem, txt218 = regestatal, clave_perfil = COALESCE(cveperfil, ''), banco = COALESCE(cvebanco, ''),
           clave_grupo = COALESCE(clave_grupo, ''), clave_banco = cvebancobanco, clave_sucursal = cvesucursal,
           clave_gestora = cveoficinagestora, clave_prod_vales = cveprodvales, sucursal_kit = sucursalkit,
           numero_contrato = numcontratobanco, numero_cliente = numclientebanco, cuenta_cargo = numcuentabanco,
           clave_prod_nomina = cveprodnomina, preferencia = darpreferencia, CUENTA_CONCENTRADORA = ctaconcentradora,
           CUENTA_IVA = ctaiva, IVA = COALESCE(iva, 0), banco_fa = COALESCE(cvebancofa, ''), contrato_fa = contratofa,
           subcontrato_fa = subcontratofa, NOMBRE_CORTO = nombrecorto, PREFIJO = prefijo, REPLICA_CAT = replicacat,
           CC_APLICA = aplicacc::int, CC_APLICADIASIG = aplicadiasig::int, CC_APLICAFINSEM = aplicafinsem::int,
           CC_LUN = luncc::int, CC_MAR = marcc::int, CC_MIE = miecc::int, CC_JUE = juecc::int, CC_VIE = viecc::int,
           CC_SAB = sabcc::int, CC_DOM = domcc::int, CC_HORAINI = ('1900-01-01 ' || horainicio)::timestamp, CC_HORAFIN = ('1900-01-01 ' || horafinal)::timestamp,
           CLAVE_AUTOMATICA = cveauto::int, ACTIVIDAD = actividad, ORIGEN_RECURSO = COALESCE(origenrecurso, 'IP'),
           REGIMEN_SAT = COALESCE(regimenfiscal, '601'), APLICA_CRP = aplicacrp, PS_FISCAL = aplicapsf,
           APLICA_UMA = aplicauma, APLICA_SEGMENTO = segmento, APLICA_EMPLEADOS = aplica_empleados,
           APLICA_DEV_ISR = aplicadevisr, APLICA_COBRO_SUBS = aplicacobrosubs, RESPETA_CVETRAB = asigna,
           CEROS_CVETRAB = ceros, DIGITOS_CVETRAB = numdigitos, BLQBAJA = bloqbaja, COMMAN = COALESCE(comman, 0),
           FHA_CAMBIO = now(), USUARIO = usuario
     WHERE CVE_ENC = enc;
END
$f$;

-- Logo de la empresa (@CLAVE_SUCURSAL vacía) o de una sucursal.
CREATE OR REPLACE FUNCTION sp_GRL_GetCompaniaLogoByClave_(clave_compania citext, clave_sucursal citext DEFAULT '')
RETURNS TABLE (clave_compania citext, clave_sucursal citext, logo bytea)
LANGUAGE sql STABLE AS $f$
    SELECT l.CLAVE_COMPANIA, l.CLAVE_SUCURSAL, l.logo FROM dbCOMPANIA_LOGO l
     WHERE l.CLAVE_COMPANIA = $1 AND l.CLAVE_SUCURSAL = COALESCE($2, '')
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertCompaniaLogo_(clave_compania citext, nombre_compania citext, clave_sucursal citext,
    nombre_sucursal citext, logo bytea)
RETURNS void
LANGUAGE sql AS $f$
    INSERT INTO dbCOMPANIA_LOGO (CLAVE_COMPANIA, nombre_compania, CLAVE_SUCURSAL, nombre_sucursal, logo)
    VALUES ($1, COALESCE($2, ''), COALESCE($3, ''), COALESCE($4, ''), $5)
    ON CONFLICT (CLAVE_COMPANIA, CLAVE_SUCURSAL) DO UPDATE SET nombre_compania = EXCLUDED.nombre_compania,
        nombre_sucursal = EXCLUDED.nombre_sucursal, logo = EXCLUDED.logo
$f$;

-- Catálogos iniciales: el perfil 999 (todas las empresas) que la pantalla propone, un grupo, el origen del
-- recurso y los regímenes fiscales de personas morales y físicas del catálogo c_RegimenFiscal del SAT.
INSERT INTO dbPERFILES (CLAVE, DESCRIPCION) VALUES ('999', 'TODAS LAS EMPRESAS') ON CONFLICT DO NOTHING;
INSERT INTO dbGRUPOS (CLAVE, NOMBRE) VALUES ('001', 'GRUPO EMPRESARIAL') ON CONFLICT DO NOTHING;
INSERT INTO dbORIGENRECURSOS (CLAVE, DESCRIPCION) VALUES ('IP', 'INGRESOS PROPIOS'), ('IF', 'INGRESOS FEDERALES'),
    ('IM', 'INGRESOS MIXTOS') ON CONFLICT DO NOTHING;
INSERT INTO dbREGIMENFISCALSAT (CLAVE, DESCRIPCION) VALUES ('601', 'GENERAL DE LEY PERSONAS MORALES'),
    ('603', 'PERSONAS MORALES CON FINES NO LUCRATIVOS'), ('605', 'SUELDOS Y SALARIOS E INGRESOS ASIMILADOS A SALARIOS'),
    ('612', 'PERSONAS FISICAS CON ACTIVIDADES EMPRESARIALES Y PROFESIONALES'), ('626', 'REGIMEN SIMPLIFICADO DE CONFIANZA')
ON CONFLICT DO NOTHING;

-- ---------------------------------------------------------------------------------------------------------
-- Sucursales (clave 58, NC580011; dbENC7 de 068 con las columnas de GarreVel CLS_SucursalInfo que captura la
-- pantalla; txt163 registro patronal lo agrega 080). Los satélites (ReciboNet R, AuditaNet A, Guardata G) que se
-- asignan a la sucursal: dbSATELITES; la sucursal guarda la posición del satélite en su combo, la 0 es "ninguno".
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbSATELITES (
    ID         int NOT NULL,
    PRODUCTO   citext NOT NULL,
    REFERENCIA citext NOT NULL DEFAULT '',
    PRIMARY KEY (PRODUCTO, ID)
);

CREATE OR REPLACE FUNCTION sp_CAT_GetSatelitesByProductoId_(producto citext, id int DEFAULT 0)
RETURNS TABLE (id int, referencia citext)
LANGUAGE sql STABLE AS $f$
    SELECT s.ID, s.REFERENCIA FROM dbSATELITES s WHERE s.PRODUCTO = $1 AND (COALESCE($2, 0) = 0 OR s.ID = $2) ORDER BY s.ID
$f$;

-- @CLAVE_SUCURSAL vacía: todas las de la empresa.
CREATE OR REPLACE FUNCTION sp_CAT_GetSucursales_(clave_empresa citext, clave_sucursal citext DEFAULT '')
RETURNS TABLE (cve16 citext, txt12 citext, clave_empresa citext, txt163 citext, txt318 citext, txt389 citext,
    txt317 citext, txt316 citext, txt315 citext, txt314 citext, num148 float, num149 float, num150 float, num151 float,
    nomcomercial citext, txt13 citext, representante1 citext, ocupacion1 citext, representante2 citext,
    ocupacion2 citext, num146 float, subclave citext, serie_timbrado citext, id_recibonet float, clave_stps citext,
    recibonet int, auditanet int, guardata int, comman float)
LANGUAGE sql STABLE AS $f$
    SELECT s.cve16, COALESCE(s.txt12, ''), s.clave_empresa, COALESCE(s.txt163, ''), s.txt318, s.txt389, s.txt317,
           s.txt316, s.txt315, s.txt314, s.num148, s.num149, s.num150, s.num151, s.NOMCOMERCIAL, s.txt13,
           s.REPRESENTANTE1, s.OCUPACION1, s.REPRESENTANTE2, s.OCUPACION2, s.num146, s.subclave, s.SERIE_TIMBRADO,
           s.ID_RECIBONET, s.CLAVE_STPS, s.RECIBONET, s.AUDITANET, s.GUARDATA, s.COMMAN
      FROM dbENC7 s WHERE s.clave_empresa = $1 AND (COALESCE($2, '') = '' OR s.cve16 = $2) ORDER BY s.cve16
$f$;

-- Alta o cambio (por empresa y clave).
CREATE OR REPLACE FUNCTION sp_CAT_ActualizaSucursales_(clave_compania citext, clave_sucursal citext, descripcion citext,
    calle citext, colonia citext, poblacion citext, municipio citext, estado citext, cp citext, telefono1 citext,
    telefono2 citext, telefono3 citext, representante citext, ocupacion citext, representante2 citext,
    ocupacion2 citext, numero citext, nomcomercial citext, gerente citext, cuenta citext, regpat citext,
    usuario citext, subclave citext, serietimbrado citext, idproyrn float, cvestps citext, idrecibonet int,
    idauditanet int, guardata int, comman float)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE
    enc int;
BEGIN
    SELECT s.CVE_ENC INTO enc FROM dbENC7 s WHERE s.clave_empresa = clave_compania AND s.cve16 = clave_sucursal;
    IF enc IS NULL THEN
        SELECT COALESCE(MAX(s.CVE_ENC), 0) + 1 INTO enc FROM dbENC7 s;
        INSERT INTO dbENC7 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve16, clave_empresa) VALUES (enc, enc, now(), usuario, clave_sucursal, clave_compania);
    END IF;
    UPDATE dbENC7 SET txt12 = descripcion, txt318 = calle, txt317 = colonia, txt316 = poblacion, txt315 = municipio,
           txt314 = estado, num148 = COALESCE(NULLIF(cp, '')::float, 0), num149 = COALESCE(NULLIF(telefono1, '')::float, 0),
           num150 = COALESCE(NULLIF(telefono2, '')::float, 0), num151 = COALESCE(NULLIF(telefono3, '')::float, 0),
           REPRESENTANTE1 = representante, OCUPACION1 = ocupacion, REPRESENTANTE2 = representante2,
           OCUPACION2 = ocupacion2, txt389 = numero, NOMCOMERCIAL = nomcomercial, txt13 = gerente,
           num146 = COALESCE(NULLIF(cuenta, '')::float, 0), txt163 = regpat, subclave = subclave,
           SERIE_TIMBRADO = serietimbrado, ID_RECIBONET = COALESCE(idproyrn, 0), CLAVE_STPS = cvestps,
           RECIBONET = idrecibonet, AUDITANET = idauditanet, GUARDATA = guardata, COMMAN = COALESCE(comman, 0),
           FHA_CAMBIO = now(), USUARIO = usuario
     WHERE CVE_ENC = enc;
END
$f$;

INSERT INTO dbSATELITES (ID, PRODUCTO, REFERENCIA) VALUES (0, 'R', 'NINGUNO'), (0, 'A', 'NINGUNO'), (0, 'G', 'NINGUNO')
ON CONFLICT DO NOTHING;

-- ---------------------------------------------------------------------------------------------------------
-- Catálogo de conceptos (clave 51, NC510011; book dbENC49 de 031 con las columnas de GarreVel CLS_ConceptosInfo y
-- las que lee la pantalla por nombre; cve95 vigente, ref_cruzada y TopeCap1..3 vienen de 061). Sus combos:
-- renglones de la declaración anual MELRETIX (dbDEMRENGLON), referencias del SAT por tipo P percepción,
-- D deducción, C concepto de cálculo (dbPERCDEDUSAT: Clave, Descripcion, Tipo, como GarreVel CLS_DbPercDeducSAT_INFO)
-- y los conceptos a los que se ajusta un neto negativo (sp_GetConceptosAjustes_, por tipo).
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbDEMRENGLON (
    renglon     int NOT NULL PRIMARY KEY,
    descripcion citext NOT NULL DEFAULT ''
);
CREATE TABLE IF NOT EXISTS dbPERCDEDUSAT (
    Tipo        citext NOT NULL,
    Clave       citext NOT NULL,
    Descripcion citext NOT NULL DEFAULT '',
    PRIMARY KEY (Tipo, Clave)
);

CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_GetCatalogoRenglonesMELRETIX_()
RETURNS TABLE (renglon int, descripcion citext)
LANGUAGE sql STABLE AS $f$ SELECT r.renglon, r.descripcion FROM dbDEMRENGLON r ORDER BY r.renglon $f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoConceptosReferenciaSAT_(tipo citext)
RETURNS TABLE (clave citext, descripcion citext)
LANGUAGE sql STABLE AS $f$
    SELECT s.Clave, s.Clave || ' - ' || s.Descripcion FROM dbPERCDEDUSAT s WHERE s.Tipo = $1 ORDER BY s.Clave
$f$;

CREATE OR REPLACE FUNCTION sp_GetConceptosAjustes_(tipo citext)
RETURNS TABLE (cve_con citext, cve_des citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.cve93, c.cve93 || ' - ' || COALESCE(c.txt79, '') FROM dbENC49 c WHERE c.cve94 = $1 ORDER BY c.cve93
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoConceptosByConcepto_(clave_concepto citext)
RETURNS TABLE (clave_concepto citext, descripcion citext, orden int, concepto_pdc citext, estado citext,
    frecuencia citext, reglamento int, finiquito citext, variabilidad citext, texto_cap1 citext, texto_cap2 citext,
    texto_cap3 citext, topecap1 float, topecap2 float, topecap3 float, saldos citext, resta citext, cta_cargo citext,
    cta_abono citext, ex_pesos float, ex_sm float, impresion citext, totaliza citext, aplica_finiquito int,
    egpgrupo int, aplica_psn citext, aplica_ietu citext, ref_cruzada citext, capturas_ceros citext,
    aplica_poliza citext, aplica_depto citext, auxiliar1 citext, auxiliar2 citext, ref_neg citext,
    referencia_sat citext, renglondem int, rubrodem citext, gtoause citext, aplicar_nomina citext, aplicar_ptu citext,
    aplicar_aguinaldo citext, aplicar_fondoahorro citext, aplicar_especial citext, exento_uma citext,
    aplica_contingencia citext, aplica_especial2 citext, rec_nom citext, rec_pa citext, rec_sin citext,
    categoria citext, desglozar citext, criterio_calculo citext, clase citext, ps_fiscal citext, aplica_uma citext,
    segmento_finiquito int, at_nom citext, at_fin citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.cve93, COALESCE(c.txt79, ''), c.num64, COALESCE(c.cve94, 'P'), COALESCE(c.cve95, 'V'), c.cve97, c.cve99,
           c.cve338, c.txt509, c.txt80, c.txt81, c.txt82, COALESCE(c.TopeCap1, 0), COALESCE(c.TopeCap2, 0),
           COALESCE(c.TopeCap3, 0), c.cve344, c.cve345, c.cve101, c.cve100, c.num62, c.num63, c.cve98, c.cve350,
           c.APLICA_FINIQUITO, c.EGPGrupo, c.APLICA_PSN, c.APLICA_IETU, COALESCE(c.ref_cruzada, ''), c.CAPTURAS_CEROS,
           c.APLICA_POLIZA, c.APLICA_DEPTO, c.AUXILIAR1, c.AUXILIAR2, c.REF_NEG, c.REFERENCIA_SAT, c.RENGLONDEM,
           c.RUBRODEM, c.GTOAUSE, c.aplicar_nomina, c.aplicar_ptu, c.aplicar_aguinaldo, c.aplicar_fondoahorro,
           c.aplicar_especial, c.EXENTO_UMA, c.APLICA_CONTINGENCIA, c.APLICA_ESPECIAL2, c.REC_NOM, c.REC_PA, c.REC_SIN,
           c.CATEGORIA, c.DESGLOZAR, c.criterio_calculo, c.CLASE, c.PS_FISCAL, c.APLICA_UMA, c.SEGMENTO_FINIQUITO,
           c.AT_NOM, c.AT_FIN
      FROM dbENC49 c WHERE c.cve93 = $1
$f$;

-- Alta o cambio (por cve93); regresa el CVE_ENC del concepto.
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_InsertCatalogoConceptosByConcepto_(usuario citext, clave_concepto citext,
    descripcion citext, cap1 citext, cap2 citext, cap3 citext, tipo citext, vigente citext, frecuencia citext,
    impresion citext, calculoisr int, ctacredito citext, ctacargo citext, expesos float, exsm float, orden int,
    variabilidad citext, finiquitos citext, saldos citext, resta citext, totalisa citext, aplicafiniquito int,
    renglondem int, rubrodem citext, egpgrupo int, gtoause citext, aplicapsn citext, aplicaietu citext,
    refcruzada citext, capturasceros citext, referencia_sat citext, aplicapoliza citext, aplicanomina citext,
    aplicaptu citext, aplicaaguinaldo citext, aplicafondoahorro citext, aplicaespecial citext,
    criteriocalculo citext, rec_nom citext, rec_pa citext, rec_sin citext, categoria citext, aplicadepto citext,
    auxiliar1 citext, auxiliar2 citext, desglozar citext, clasecon citext, psfiscal citext, aplicauma citext,
    topecap1 float, topecap2 float, topecap3 float, segmento_finiquito int, ref_neg citext, exentouma citext,
    aplicacont citext, especial2 citext, atnom citext, atfin citext)
RETURNS TABLE (id int)
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE
    enc int;
BEGIN
    SELECT c.CVE_ENC INTO enc FROM dbENC49 c WHERE c.cve93 = clave_concepto;
    IF enc IS NULL THEN
        SELECT COALESCE(MAX(c.CVE_ENC), 0) + 1 INTO enc FROM dbENC49 c WHERE c.CVE_ENC < 8000;
        INSERT INTO dbENC49 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve93) VALUES (enc, enc, now(), usuario, clave_concepto);
    END IF;
    UPDATE dbENC49 SET txt79 = descripcion, txt80 = COALESCE(cap1, ''), txt81 = COALESCE(cap2, ''), txt82 = COALESCE(cap3, ''),
           cve94 = tipo, cve95 = vigente, cve97 = frecuencia, cve98 = impresion, cve99 = calculoisr,
           cve100 = COALESCE(ctacredito, ''), cve101 = COALESCE(ctacargo, ''), num62 = COALESCE(expesos, 0),
           num63 = COALESCE(exsm, 0), num64 = orden, txt509 = variabilidad, cve338 = finiquitos, cve344 = saldos,
           cve345 = resta, cve350 = totalisa, APLICA_FINIQUITO = aplicafiniquito, RENGLONDEM = COALESCE(renglondem, 0),
           RUBRODEM = rubrodem, EGPGrupo = egpgrupo, GTOAUSE = gtoause, APLICA_PSN = aplicapsn, APLICA_IETU = aplicaietu,
           ref_cruzada = refcruzada, CAPTURAS_CEROS = capturasceros, REFERENCIA_SAT = COALESCE(referencia_sat, ''),
           APLICA_POLIZA = aplicapoliza, aplicar_nomina = aplicanomina, aplicar_ptu = aplicaptu,
           aplicar_aguinaldo = aplicaaguinaldo, aplicar_fondoahorro = aplicafondoahorro,
           aplicar_especial = aplicaespecial, criterio_calculo = criteriocalculo, REC_NOM = rec_nom, REC_PA = rec_pa,
           REC_SIN = rec_sin, CATEGORIA = categoria, APLICA_DEPTO = aplicadepto, AUXILIAR1 = auxiliar1,
           AUXILIAR2 = auxiliar2, DESGLOZAR = desglozar, CLASE = clasecon, PS_FISCAL = psfiscal, APLICA_UMA = aplicauma,
           TopeCap1 = topecap1, TopeCap2 = topecap2, TopeCap3 = topecap3, SEGMENTO_FINIQUITO = segmento_finiquito,
           REF_NEG = COALESCE(ref_neg, ''), EXENTO_UMA = exentouma, APLICA_CONTINGENCIA = aplicacont,
           APLICA_ESPECIAL2 = especial2, AT_NOM = atnom, AT_FIN = atfin, FHA_CAMBIO = now(), USUARIO = usuario
     WHERE CVE_ENC = enc;
    RETURN QUERY SELECT enc;
END
$f$;

INSERT INTO dbDEMRENGLON (renglon, descripcion) VALUES (0, 'NO APLICA'), (1, 'SUELDOS, SALARIOS Y CONCEPTOS ASIMILADOS'),
    (2, 'GRATIFICACION ANUAL'), (3, 'PRIMA VACACIONAL'), (4, 'OTROS INGRESOS POR SALARIOS')
ON CONFLICT DO NOTHING;
-- Claves de los catálogos c_TipoPercepcion y c_TipoDeduccion del SAT; "000" para lo que no se timbra.
INSERT INTO dbPERCDEDUSAT (Tipo, Clave, Descripcion) VALUES
    ('P', '000', 'NO APLICA'), ('P', '001', 'SUELDOS, SALARIOS RAYAS Y JORNALES'), ('P', '002', 'GRATIFICACION ANUAL (AGUINALDO)'),
    ('P', '019', 'HORAS EXTRA'), ('P', '021', 'PRIMA VACACIONAL'), ('P', '038', 'OTROS INGRESOS POR SALARIOS'),
    ('D', '000', 'NO APLICA'), ('D', '001', 'SEGURIDAD SOCIAL'), ('D', '002', 'ISR'), ('D', '004', 'OTROS'),
    ('D', '010', 'PAGO POR CREDITO DE VIVIENDA'), ('C', '000', 'NO APLICA')
ON CONFLICT DO NOTHING;

-- ---------------------------------------------------------------------------------------------------------
-- Frecuencias de pago (clave 52, NC520011): los tipos de nómina de una empresa (dbENC46 de 030: cve63 clave, txt60
-- descripción, txt61 periodo actual, CATEGORIA, tabla_ispt y las banderas que captura la pantalla) y sus
-- periodos (dbDET46, unidos por NUM_DOC). El calendario que propone NC450011 (sp_CAP_GenerarCalendariosNomina_)
-- queda por usuario y tipo de nómina en dbCALENDARIOS_TMP hasta que sp_CAP_InsertCalendariosNomina_ lo pasa a
-- dbDET46 con los parámetros de cada periodo en dbENC45 (inicio/fin de mes, bimestre y año, mes de acumulación).
-- Un periodo "tiene cálculo" si hay trabajadores calculados en dbEMPLEADOS_CALCULADOS (080); NC52A011 lo borra al
-- cambiar el periodo actual. NC520012: los recibos de la nómina (columnas RECIBO_* de dbENC46), escogidos del
-- catálogo de formatos de recibo dbRECIBOS (cve40 clave, txt29 descripción, txt30 archivo del reporte).
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbCALENDARIOS_TMP (
    USUARIO         citext NOT NULL,
    TIPO_NOMINA     int NOT NULL,
    CVE_PERIODO     citext NOT NULL,
    FECHA_INICIAL   timestamp NOT NULL,
    FECHA_FINAL     timestamp NOT NULL,
    DIAS            int NOT NULL,
    EJERCICIO       int NOT NULL,
    SECUENCIA       int NOT NULL DEFAULT 0,
    PERIODOS_MES    int NOT NULL DEFAULT 0,
    INICIO_MES      citext NOT NULL DEFAULT 'NO',
    FIN_MES         citext NOT NULL DEFAULT 'NO',
    INICIO_BIMESTRE citext NOT NULL DEFAULT 'NO',
    FIN_BIMESTRE    citext NOT NULL DEFAULT 'NO',
    INICIO_ANIO     citext NOT NULL DEFAULT 'NO',
    FIN_ANIO        citext NOT NULL DEFAULT 'NO',
    ESPECIAL1       citext NOT NULL DEFAULT 'NO',
    ESPECIAL2       citext NOT NULL DEFAULT 'NO',
    MES_ACUMULACION citext NOT NULL DEFAULT '',
    PRIMARY KEY (USUARIO, TIPO_NOMINA, CVE_PERIODO)
);
CREATE TABLE IF NOT EXISTS dbRECIBOS (
    cve40 citext NOT NULL PRIMARY KEY,
    txt29 citext NOT NULL DEFAULT '',
    txt30 citext NOT NULL DEFAULT ''
);

-- @TIPONOMINA vacío: todas las de la empresa (la validación de clave repetida busca la que se captura).
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetFrecuenciasPago_(clave_empresa citext, tiponomina citext DEFAULT '')
RETURNS TABLE (frecuencia citext, descripcion citext, periodoactual citext, tabla_ispt citext, categoria citext,
    bloqueacal citext, bloqueatipo citext, bloqueaaant citext, aplica_aviso_ause citext, tope_aviso_ause int,
    aplica_sepd citext, aplica_subs citext, aplica_mes_nat citext, aplica_sd_aia citext)
LANGUAGE sql STABLE AS $f$
    SELECT e.cve63, COALESCE(e.txt60, ''), COALESCE(e.txt61, ''), COALESCE(e.tabla_ispt, '99'), COALESCE(e.CATEGORIA, ''),
           e.BLOQUEACAL, e.BLOQUEATIPO, e.BLOQUEAAANT, e.APLICA_AVISO_AUSE, e.TOPE_AVISO_AUSE, e.APLICA_SEPD,
           e.APLICA_SUBS, e.APLICA_MES_NAT, e.APLICA_SD_AIA
      FROM dbENC46 e WHERE e.clave_empresa = $1 AND (COALESCE($2, '') = '' OR e.cve63 = $2) ORDER BY e.cve63
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetFrecuenciasPagoPeriodos_(clave_empresa citext, tiponomina citext)
RETURNS TABLE (periodo citext, fecha_inicial timestamp, fecha_final timestamp)
LANGUAGE sql STABLE AS $f$
    SELECT d.cve64, d.fha64, d.fha65 FROM dbENC46 e JOIN dbDET46 d ON d.NUM_DOC = e.NUM_DOC
     WHERE e.clave_empresa = $1 AND e.cve63 = $2 ORDER BY d.cve64
$f$;

-- Alta o cambio (por empresa y clave); un @PERIODO vacío deja el periodo actual como estaba.
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_ActualizaFrecuenciasPago_(clave_empresa citext, tiponomina citext,
    descripcion citext, periodo citext, categoria citext, tablaispt citext, usuario citext, blqcal citext,
    blqtip citext, blqcalant citext, aplicatopeause citext, topeause int, aplicasepd citext, aplicasubs citext,
    aplicadiasn citext, aplicasdaia citext)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE
    enc int;
BEGIN
    SELECT e.CVE_ENC INTO enc FROM dbENC46 e WHERE e.clave_empresa = clave_empresa AND e.cve63 = tiponomina;
    IF enc IS NULL THEN
        SELECT COALESCE(MAX(e.CVE_ENC), 0) + 1 INTO enc FROM dbENC46 e;
        INSERT INTO dbENC46 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve63, clave_empresa, txt61)
        VALUES (enc, enc, now(), usuario, tiponomina, clave_empresa, '');
    END IF;
    UPDATE dbENC46 SET txt60 = descripcion, txt61 = CASE WHEN COALESCE(periodo, '') = '' THEN txt61 ELSE periodo END,
           CATEGORIA = categoria, tabla_ispt = tablaispt, BLOQUEACAL = blqcal, BLOQUEATIPO = COALESCE(blqtip, 'P'),
           BLOQUEAAANT = blqcalant, APLICA_AVISO_AUSE = aplicatopeause, TOPE_AVISO_AUSE = COALESCE(topeause, 0),
           APLICA_SEPD = aplicasepd, APLICA_SUBS = aplicasubs, APLICA_MES_NAT = aplicadiasn, APLICA_SD_AIA = aplicasdaia,
           FHA_CAMBIO = now(), USUARIO = usuario
     WHERE CVE_ENC = enc;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_ValidaCalculoPeriodo_(cveempresa citext, tiponomina citext, periodo citext)
RETURNS TABLE (calculo citext)
LANGUAGE sql STABLE AS $f$
    SELECT (CASE WHEN EXISTS (SELECT 1 FROM dbEMPLEADOS_CALCULADOS c WHERE c.CLAVE_EMPRESA = $1 AND c.TIPO_NOMINA = $2
                                AND c.CLAVE_PERIODO = $3) THEN 'SI' ELSE 'NO' END)::citext
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_BorrarCalculoPeriodo_(cveempresa citext, tiponomina citext, periodo citext)
RETURNS void
LANGUAGE sql AS $f$
    DELETE FROM dbEMPLEADOS_CALCULADOS c WHERE c.CLAVE_EMPRESA = $1 AND c.TIPO_NOMINA = $2 AND c.CLAVE_PERIODO = $3
$f$;

-- Propone los periodos que caben de @FechaInicial a @FechaFinal: quincenas del 1 al 15 y del 16 al fin de mes, meses
-- naturales (30 días salvo @APLICAMESN 'SI'), o @DiasporPeriodo días seguidos (semanal, decenal, catorcenal).
-- Clave = ejercicio y consecutivo a dos dígitos; el mes del periodo es el de su fecha final.
CREATE OR REPLACE FUNCTION sp_CAP_GenerarCalendariosNomina_(tiponomina int, fechainicial timestamp,
    fechafinal timestamp, diasporperiodo int, ejer int DEFAULT NULL, categoria citext DEFAULT '', usuario citext DEFAULT '',
    bisiesto citext DEFAULT 'NO', especial1 citext DEFAULT 'NO', especial2 citext DEFAULT 'NO', aplicasepd citext DEFAULT 'NO',
    aplicamesn citext DEFAULT 'NO')
RETURNS TABLE (cve_periodoactual citext, fi_periodoactual timestamp, ff_periodoactual timestamp, dias_periodo int,
    mes_nom citext, secuencia int, total_p_mes int, inicio_mes citext, fin_mes citext, inicio_bimestre citext,
    fin_bimestre citext, inicio_anio citext, fin_anio citext)
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE
    ini date := fechainicial::date;
    fin date;
    n int := 0;
    anio int := COALESCE(ejer, extract(year FROM fechainicial)::int);
    meses text[] := ARRAY['ENERO','FEBRERO','MARZO','ABRIL','MAYO','JUNIO','JULIO','AGOSTO','SEPTIEMBRE','OCTUBRE',
                          'NOVIEMBRE','DICIEMBRE'];
BEGIN
    DELETE FROM dbCALENDARIOS_TMP t WHERE t.USUARIO = COALESCE(usuario, '') AND t.TIPO_NOMINA = tiponomina;
    WHILE ini <= fechafinal::date LOOP
        IF categoria = 'QUINCENAL' THEN
            fin := CASE WHEN extract(day FROM ini) <= 15 THEN date_trunc('month', ini)::date + 14
                        ELSE (date_trunc('month', ini) + interval '1 month - 1 day')::date END;
        ELSIF categoria = 'MENSUAL' THEN
            fin := (date_trunc('month', ini) + interval '1 month - 1 day')::date;
        ELSE
            fin := ini + GREATEST(COALESCE(diasporperiodo, 7), 1) - 1;
        END IF;
        EXIT WHEN fin > fechafinal::date;
        n := n + 1;
        INSERT INTO dbCALENDARIOS_TMP (USUARIO, TIPO_NOMINA, CVE_PERIODO, FECHA_INICIAL, FECHA_FINAL, DIAS, EJERCICIO,
               MES_ACUMULACION, ESPECIAL1, ESPECIAL2)
        VALUES (COALESCE(usuario, ''), tiponomina, anio::text || lpad(n::text, 2, '0'), ini, fin,
                CASE WHEN categoria = 'MENSUAL' AND COALESCE(aplicamesn, 'NO') <> 'SI' THEN 30 ELSE fin - ini + 1 END,
                anio, meses[extract(month FROM fin)::int], COALESCE(especial1, 'NO'), COALESCE(especial2, 'NO'));
        ini := fin + 1;
    END LOOP;
    UPDATE dbCALENDARIOS_TMP t SET SECUENCIA = s.sec, PERIODOS_MES = s.tot,
           INICIO_MES = CASE WHEN s.sec = 1 THEN 'SI' ELSE 'NO' END,
           FIN_MES = CASE WHEN s.sec = s.tot THEN 'SI' ELSE 'NO' END,
           INICIO_BIMESTRE = CASE WHEN s.sec = 1 AND s.mes % 2 = 1 THEN 'SI' ELSE 'NO' END,
           FIN_BIMESTRE = CASE WHEN s.sec = s.tot AND s.mes % 2 = 0 THEN 'SI' ELSE 'NO' END,
           INICIO_ANIO = CASE WHEN s.num = 1 THEN 'SI' ELSE 'NO' END,
           FIN_ANIO = CASE WHEN s.num = s.todos THEN 'SI' ELSE 'NO' END
      FROM (SELECT c.CVE_PERIODO, extract(month FROM c.FECHA_FINAL)::int AS mes,
                   row_number() OVER (PARTITION BY extract(year FROM c.FECHA_FINAL), extract(month FROM c.FECHA_FINAL) ORDER BY c.FECHA_INICIAL)::int AS sec,
                   count(*) OVER (PARTITION BY extract(year FROM c.FECHA_FINAL), extract(month FROM c.FECHA_FINAL))::int AS tot,
                   row_number() OVER (ORDER BY c.FECHA_INICIAL)::int AS num, count(*) OVER ()::int AS todos
              FROM dbCALENDARIOS_TMP c WHERE c.USUARIO = COALESCE(usuario, '') AND c.TIPO_NOMINA = tiponomina) s
     WHERE t.USUARIO = COALESCE(usuario, '') AND t.TIPO_NOMINA = tiponomina AND t.CVE_PERIODO = s.CVE_PERIODO;
    RETURN QUERY
        SELECT t.CVE_PERIODO, t.FECHA_INICIAL, t.FECHA_FINAL, t.DIAS, t.MES_ACUMULACION, t.SECUENCIA, t.PERIODOS_MES,
               t.INICIO_MES, t.FIN_MES, t.INICIO_BIMESTRE, t.FIN_BIMESTRE, t.INICIO_ANIO, t.FIN_ANIO
          FROM dbCALENDARIOS_TMP t WHERE t.USUARIO = COALESCE(usuario, '') AND t.TIPO_NOMINA = tiponomina
         ORDER BY t.CVE_PERIODO;
END
$f$;

-- Pasa a la nómina de la empresa los periodos propuestos por el usuario (los que ya tenga no se repiten); si la
-- nómina no tenía periodo actual, queda el primero. Sin empresa (ALVEVO, 006), la primera que tenga ese tipo.
CREATE OR REPLACE FUNCTION sp_CAP_InsertCalendariosNomina_(clave_empresa citext DEFAULT NULL, tiponomina int DEFAULT NULL,
    usuario citext DEFAULT '')
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE
    e dbENC46%ROWTYPE;
    t record;
    par int;
    det int;
BEGIN
    SELECT * INTO e FROM dbENC46 n WHERE n.clave_empresa = COALESCE(clave_empresa, n.clave_empresa) AND n.cve63 = tiponomina::text
     ORDER BY n.clave_empresa LIMIT 1;
    IF e.CVE_ENC IS NULL THEN
        RAISE EXCEPTION 'No existe la frecuencia de pago % de la empresa %', tiponomina, clave_empresa;
    END IF;
    FOR t IN SELECT * FROM dbCALENDARIOS_TMP c WHERE c.USUARIO = COALESCE(usuario, '') AND c.TIPO_NOMINA = tiponomina
               AND NOT EXISTS (SELECT 1 FROM dbDET46 d WHERE d.NUM_DOC = e.NUM_DOC AND d.cve64 = c.CVE_PERIODO)
             ORDER BY c.CVE_PERIODO LOOP
        SELECT COALESCE(MAX(p.CVE_ENC), 0) + 1 INTO par FROM dbENC45 p;
        INSERT INTO dbENC45 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve65, cve66, cve67, cve68, cve69, cve70, cve71, cve72,
                             cve73, Incluye_Bajas)
        VALUES (par, par, now(), usuario, t.INICIO_MES, t.FIN_MES, t.INICIO_ANIO, t.FIN_ANIO, t.INICIO_BIMESTRE,
                t.FIN_BIMESTRE, t.ESPECIAL1, t.ESPECIAL2, t.MES_ACUMULACION, 'SI');
        SELECT COALESCE(MAX(d.idDet), 0) + 1 INTO det FROM dbDET46 d;
        INSERT INTO dbDET46 (idDet, CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve64, fha64, fha65, num48, num49, txt388, num280,
                             num281, fha538, fha539, Ejercicio, Fecha_Pago)
        VALUES (det, e.CVE_ENC, e.NUM_DOC, now(), usuario, t.CVE_PERIODO, t.FECHA_INICIAL, t.FECHA_FINAL, t.DIAS, par,
                'ABIERTO', t.SECUENCIA, t.PERIODOS_MES, t.FECHA_INICIAL, t.FECHA_FINAL, t.EJERCICIO, t.FECHA_FINAL);
    END LOOP;
    UPDATE dbENC46 n SET txt61 = (SELECT MIN(c.CVE_PERIODO) FROM dbCALENDARIOS_TMP c
                                   WHERE c.USUARIO = COALESCE(usuario, '') AND c.TIPO_NOMINA = tiponomina)
     WHERE n.CVE_ENC = e.CVE_ENC AND COALESCE(n.txt61, '') = '';
    DELETE FROM dbCALENDARIOS_TMP c WHERE c.USUARIO = COALESCE(usuario, '') AND c.TIPO_NOMINA = tiponomina;
END
$f$;

-- Qué información lleva cada recibo del catálogo: 0 nómina, 1 pensión alimenticia, 2 ambas; NR850019 (REPNOM) la lee
-- de GetCatalogoRecibos (columna INFORMACION) y la pasa como N/P/S.
ALTER TABLE dbRECIBOS ADD COLUMN IF NOT EXISTS INFORMACION citext NOT NULL DEFAULT '0';
DROP FUNCTION IF EXISTS sp_CLS_CATALOGOS_GetCataloRecibosPago_(citext);
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCataloRecibosPago_(cverec citext DEFAULT '*')
RETURNS TABLE (cve40 citext, txt29 citext, txt30 citext, informacion citext)
LANGUAGE sql STABLE AS $f$
    SELECT r.cve40, r.txt29, r.txt30, r.INFORMACION FROM dbRECIBOS r WHERE COALESCE($1, '*') = '*' OR r.cve40 = $1 ORDER BY r.cve40
$f$;

CREATE OR REPLACE FUNCTION sp_rpt_GetRecibosByTipoNomina_(clave_empresa citext, clave_nomina citext)
RETURNS TABLE (recibo_original citext, recibo_copia citext, recibopen_original citext, recibopen_copia citext,
    preferencia citext)
LANGUAGE sql STABLE AS $f$
    SELECT e.RECIBO_ORIGINAL, e.RECIBO_COPIA, e.RECIBOPEN_ORIGINAL, e.RECIBOPEN_COPIA, e.PREFERENCIA_RECIBO
      FROM dbENC46 e WHERE e.clave_empresa = $1 AND e.cve63 = $2
$f$;

CREATE OR REPLACE FUNCTION sp_rpt_ActualizaRecibosByTipoNomina_(clave_empresa citext, clave_nomina citext,
    recibo_original citext, recibo_copia citext, recibopen_original citext, recibopen_copia citext, preferencia citext)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dbENC46 SET RECIBO_ORIGINAL = $3, RECIBO_COPIA = $4, RECIBOPEN_ORIGINAL = $5, RECIBOPEN_COPIA = $6,
           PREFERENCIA_RECIBO = $7
     WHERE clave_empresa = $1 AND cve63 = $2
$f$;

-- Formatos de recibo que se pueden escoger (el reporte de recibo por clave de trabajador de 014).
INSERT INTO dbRECIBOS (cve40, txt29, txt30, INFORMACION) VALUES ('001', 'RECIBO DE NOMINA', 'RPT_RECIBO_ClaveTrabajador.rpt', '0'),
    ('002', 'RECIBO DE PENSION ALIMENTICIA', 'RPT_RECIBO_ClaveTrabajador.rpt', '1')
ON CONFLICT DO NOTHING;

-- ---------------------------------------------------------------------------------------------------------
-- Documentos varios (clave 55, NC550010, con la CLS_CONTRATOS de 007). El catálogo de documentos es el book
-- "Catalogo Contratos" (dbENC23, GarreVel CLS_CatalogoContratosInfo: cve40 clave, txt29 descripción, txt30 archivo
-- del reporte; IMP_DEFAULT / IMP_RUTA impresora y CLAVE_EMPRESA, que le agrega el instalador de 020); TIPO dice en
-- qué lista sale: DV documento por empleado, DF formato de la empresa. Los trabajadores que se imprimen quedan
-- por usuario en dbTRABAJADORES_CONTRATO, con sus datos de dbENC77 y lo que captura la pantalla; de ahí los lee el
-- reporte. El tipo de contrato (Eventual/Permanente) del trabajador es el de sus datos de IMSS (dbENC70.txt110,
-- por dbENC77.num74, del ABC de trabajadores).
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbENC23 (
    CVE_ENC       int NOT NULL PRIMARY KEY,
    CVE_BLOQ      int NULL,
    NUM_DOC       int NULL,
    FHA_ALTA      timestamp NULL,
    FHA_CAMBIO    timestamp NULL,
    USUARIO       citext NULL,
    cve40         citext NOT NULL,
    txt29         citext NOT NULL DEFAULT '',
    txt30         citext NOT NULL DEFAULT '',
    TIPO          citext NOT NULL DEFAULT 'DV',
    CLAVE_EMPRESA citext NOT NULL DEFAULT '',
    IMP_DEFAULT   citext NOT NULL DEFAULT 'SI',
    IMP_RUTA      citext NOT NULL DEFAULT ''
);
CREATE TABLE IF NOT EXISTS dbTRABAJADORES_CONTRATO (
    USUARIO          citext NOT NULL,
    CLAVE_TRABAJADOR citext NOT NULL,
    ID_CONTRATO      int NOT NULL DEFAULT 0,
    TIPO_DOCUMENTO   citext NOT NULL,
    NOMBRE           citext NOT NULL DEFAULT '',
    CLAVE_EMPRESA    citext NOT NULL DEFAULT '',
    CLAVE_SUCURSAL   citext NOT NULL DEFAULT '',
    CLAVE_DEPTO      citext NOT NULL DEFAULT '',
    CLAVE_PUESTO     citext NOT NULL DEFAULT '',
    SUELDO_DIARIO    float NOT NULL DEFAULT 0,
    FECHA_INGRESO    timestamp NULL,
    HORARIO          citext NOT NULL DEFAULT '',
    HORARIO_COMIDA   citext NOT NULL DEFAULT '',
    DIAS_COMIDA      citext NOT NULL DEFAULT '',
    DIAS_DESCANSO    citext NOT NULL DEFAULT '',
    FECHA_BAJA       timestamp NULL,
    FORZAR_FECHA     citext NOT NULL DEFAULT 'NO',
    PRIMARY KEY (USUARIO, CLAVE_TRABAJADOR)
);

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoDocumentosVarios_(tipo citext)
RETURNS TABLE (clave citext, descripcion citext)
LANGUAGE sql STABLE AS $f$ SELECT d.cve40, d.txt29 FROM dbENC23 d WHERE d.TIPO = $1 ORDER BY d.cve40 $f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetPropiedadesDocumento_(clave citext)
RETURNS TABLE (clave citext, descripcion citext, archivo citext, imp_default citext, imp_ruta citext)
LANGUAGE sql STABLE AS $f$
    SELECT d.cve40, d.txt29, d.txt30, d.IMP_DEFAULT, d.IMP_RUTA FROM dbENC23 d WHERE d.cve40 = $1
$f$;

-- Los filtros de sucursal, departamento y vigencia llegan ya armados por la pantalla sobre el alias T de dbENC77
-- ("(T.cve111 in ('MTY'))", "AND (T.cve343 = 'SI')"); @TIPOCON TODOS no filtra por tipo de contrato.
CREATE OR REPLACE FUNCTION sp_CON_GetEmpleadosDocsVarios_(cveempresa citext, filtrosuc citext, filtrodepto citext,
    filtropersonal citext, tipocon citext)
RETURNS TABLE (clave_trabajador citext, nombre citext)
LANGUAGE plpgsql STABLE AS $f$
BEGIN
    RETURN QUERY EXECUTE
        'SELECT T.cve107, (COALESCE(T.txt93, '''') || '' '' || COALESCE(T.txt91, '''') || '' '' || COALESCE(T.txt92, ''''))::citext
           FROM dbENC77 T WHERE T.cve340 = $1 AND ' || filtrosuc || ' AND ' || filtrodepto || ' ' || COALESCE(filtropersonal, '') ||
        CASE WHEN COALESCE(tipocon, 'TODOS') IN ('', 'TODOS') THEN ''
             ELSE ' AND EXISTS (SELECT 1 FROM dbENC70 I WHERE I.NUM_DOC = T.num74 AND I.txt110 = $2)' END ||
        ' ORDER BY T.cve107'
        USING cveempresa, tipocon;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CON_CargaTrabajadoresContrato_(usuario citext, clave_trabajador citext, id_contrato int,
    limpia citext, tipo_documento citext)
RETURNS void
LANGUAGE plpgsql AS $f$
BEGIN
    IF limpia = 'S' THEN
        DELETE FROM dbTRABAJADORES_CONTRATO c WHERE c.USUARIO = $1;
    END IF;
    DELETE FROM dbTRABAJADORES_CONTRATO c WHERE c.USUARIO = $1 AND c.CLAVE_TRABAJADOR = $2;
    INSERT INTO dbTRABAJADORES_CONTRATO (USUARIO, CLAVE_TRABAJADOR, ID_CONTRATO, TIPO_DOCUMENTO, NOMBRE, CLAVE_EMPRESA,
           CLAVE_SUCURSAL, CLAVE_DEPTO, CLAVE_PUESTO, SUELDO_DIARIO, FECHA_INGRESO)
    SELECT $1, t.cve107, COALESCE($3, 0), $5, TRIM(COALESCE(t.txt93, '') || ' ' || COALESCE(t.txt91, '') || ' ' || COALESCE(t.txt92, '')),
           COALESCE(t.cve340, ''), COALESCE(t.cve111, ''), COALESCE(t.cve109, ''), COALESCE(t.cve110, ''), COALESCE(t.num65, 0), t.fha90
      FROM dbENC77 t WHERE t.cve107 = $2
     LIMIT 1;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CON_DocumentosActualizaPropiedades_(usuario citext, horario citext, horario_comida citext,
    dias_comida citext, dias_descanso citext, fecha_baja timestamp, forzar_fecha citext)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dbTRABAJADORES_CONTRATO SET HORARIO = $2, HORARIO_COMIDA = $3, DIAS_COMIDA = $4, DIAS_DESCANSO = $5,
           FECHA_BAJA = $6, FORZAR_FECHA = $7
     WHERE USUARIO = $1
$f$;

-- Un documento por empleado y un formato de empresa; sus reportes (en blanco) los copia 007 a bin/reportes/.
INSERT INTO dbENC23 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve40, txt29, txt30, TIPO) VALUES
    (1, 1, '2026-01-01', 'ADMIN', 'CL', 'CONSTANCIA LABORAL', 'reportes/DOC_CONSTANCIA_LABORAL.rpt', 'DV'),
    (2, 2, '2026-01-01', 'ADMIN', 'SV', 'SOLICITUD DE VACACIONES', 'reportes/DOC_SOLICITUD_VACACIONES.rpt', 'DF')
ON CONFLICT DO NOTHING;

-- ---------------------------------------------------------------------------------------------------------
-- Requisiciones de personal (NC820010 y su captura NC810010; SQL en línea de 038 CLS_RequisicionTrabajadorDAL, que
-- nombra las columnas entre corchetes como las escribe el código).
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbREQTRABAJADOR (
    ID int GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    activo boolean NOT NULL DEFAULT true,
    cve_Empresa citext, cve_Sucursal citext, cve_Departamento citext, cve_Puesto citext, cve_Trabajador citext,
    fecha_Ingerso timestamp, tipo_Empleado citext, tipo_Contrato citext, contrato_Por citext, fecha_Vencimiento timestamp,
    sustituye_A citext, apellido_Paterno citext, apellido_Materno citext, Nombres citext, Fecha_Nacimiento timestamp,
    lugar_Nacimiento citext, edad int, estado_Civil citext, sexo citext, nivel_Maximo_Estudios citext,
    documento_Probatorio citext, año_Emisión int, institución_Educativa citext, nombre_Carrera citext, IMSS citext,
    UMFF citext, RFC_y_Homoclave citext, credito_Infonavit boolean, numero_Credito_Infonavit bigint,
    credito_FONACOT boolean, numero_Credito_FONACOT bigint, calle citext, numero_Exterior citext, numero_interior citext,
    colonia citext, municipio citext, estado citext, codigo_Postal citext, telefono citext, cuenta_Banco citext,
    eMail citext, CURP citext, nombre_Madre citext, nombre_Padre citext, avisar_A citext, nombre_Conyugue citext,
    nombre_Hijos_1 citext, nombre_Hijos_2 citext, nombre_Hijos_3 citext, nombre_Hijos_4 citext,
    fecha_Nacimiento_1 timestamp, fecha_Nacimiento_2 timestamp, fecha_Nacimiento_3 timestamp, fecha_Nacimiento_4 timestamp,
    sueldo_Mensual float, salario_Diario float, salario_Diario_Integrado float
);

-- ---------------------------------------------------------------------------------------------------------
-- Parámetros del sistema por empresa y sucursal (clave 59, NC410012): los renglones de dbPARAMS02 (041, con las
-- columnas que captura la pantalla) que lee el cálculo (calc_parametros_v de 080). Los parámetros de proyección de
-- un ejercicio son otro juego completo, con los datos de la proyección, en dbPARAMS02_PROY. Combos: criterios de
-- proyección del ISR (dbCRITERIOSISR) y modo de operación (dbMODOOPERACION: el cálculo lee la primera letra, A
-- asalariados, C honorarios). En alta, las sucursales de la empresa que aún no tienen parámetros.
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbCRITERIOSISR (
    CLAVE       citext NOT NULL PRIMARY KEY,
    DESCRIPCION citext NOT NULL DEFAULT ''
);
CREATE TABLE IF NOT EXISTS dbMODOOPERACION (
    CLAVE       citext NOT NULL PRIMARY KEY,
    DESCRIPCION citext NOT NULL DEFAULT ''
);
CREATE TABLE IF NOT EXISTS dbPARAMS02_PROY (
    CLAVE_COMPANIA citext NOT NULL, CLAVE_SUCURSAL citext NOT NULL, EJERCICIO int NOT NULL,
    minimo_df float NOT NULL DEFAULT 0, SINDICALIZADOS citext NOT NULL DEFAULT '',
    cuota_sindical_c float NOT NULL DEFAULT 0, cuota_sindical_p float NOT NULL DEFAULT 0,
    inscripcion_sindical float NOT NULL DEFAULT 0, seguroVida_sindicato float NOT NULL DEFAULT 0,
    seguroVida_confianza float NOT NULL DEFAULT 0, vales_despensa_Sp float NOT NULL DEFAULT 0,
    vales_despensa_Sc float NOT NULL DEFAULT 0, vales_despensa_Cp float NOT NULL DEFAULT 0,
    vales_despensa_Cc float NOT NULL DEFAULT 0, fondo_ahorro_Sp float NOT NULL DEFAULT 0,
    fondo_ahorro_Sc float NOT NULL DEFAULT 0, fondo_ahorro_Cp float NOT NULL DEFAULT 0,
    fondo_ahorro_Cc float NOT NULL DEFAULT 0, premio_puntual_Sp float NOT NULL DEFAULT 0,
    premio_puntual_Sc float NOT NULL DEFAULT 0, premio_puntual_Cp float NOT NULL DEFAULT 0,
    premio_puntual_Cc float NOT NULL DEFAULT 0, premio_asistencia_Sp float NOT NULL DEFAULT 0,
    premio_asistencia_Sc float NOT NULL DEFAULT 0, premio_asistencia_Cp float NOT NULL DEFAULT 0,
    premio_asistencia_Cc float NOT NULL DEFAULT 0, factor_subcidio float NOT NULL DEFAULT 0,
    prima_dominical float NOT NULL DEFAULT 0, primaDom_automatica boolean NOT NULL DEFAULT false,
    cuartos_extras float NOT NULL DEFAULT 0, descuento_comedor boolean NOT NULL DEFAULT false,
    alimentos float NOT NULL DEFAULT 0, noPaga_fondo_Depto citext NOT NULL DEFAULT '',
    noPaga_fondo_Puesto citext NOT NULL DEFAULT '', polizaSeguro_infonavit float NOT NULL DEFAULT 0,
    valor_2pSn float NOT NULL DEFAULT 0, conceptos_prevision citext NOT NULL DEFAULT '',
    pago_confianza boolean NOT NULL DEFAULT false, tipo_corte_aus citext NOT NULL DEFAULT '',
    tipo_corte_vac citext NOT NULL DEFAULT '', tipo_corte_inca citext NOT NULL DEFAULT '',
    CLAVE_FORMULARIO citext NOT NULL DEFAULT '', noPaga_primaDominical_Depto citext NOT NULL DEFAULT '',
    noPaga_primaDominical_Puesto citext NOT NULL DEFAULT '', noPaga_primaDominical_TT citext NOT NULL DEFAULT '',
    valor_IETU float NOT NULL DEFAULT 0, tipo_cambio float NOT NULL DEFAULT 0,
    tipo_prima_vacacional citext NOT NULL DEFAULT '', dias_proyecta float NOT NULL DEFAULT 30.4166,
    Dias_Aplica citext NOT NULL DEFAULT '', Tipo_Trabajador citext NOT NULL DEFAULT '',
    pago_vigencia citext NOT NULL DEFAULT 'SI', ispt_proyecta float NOT NULL DEFAULT 0,
    subsidio_incap int NOT NULL DEFAULT 0, UMA_DIARIO float NOT NULL DEFAULT 0,
    UMA_MENSUAL float NOT NULL DEFAULT 0, UMA_ANUAL float NOT NULL DEFAULT 0, zona citext NOT NULL DEFAULT '',
    APLICA_CONSN citext NOT NULL DEFAULT 'NO', conceptos_2pSn citext NOT NULL DEFAULT '',
    pago_sindical boolean NOT NULL DEFAULT false, Paga_Complemento_PTU float NOT NULL DEFAULT 0,
    Importe_Complemento_PTU float NOT NULL DEFAULT 0, trab_p_punt citext NOT NULL DEFAULT '',
    trab_p_asis citext NOT NULL DEFAULT '', modo_operacion citext NOT NULL DEFAULT 'ASALARIADOS',
    socio_activo citext NOT NULL DEFAULT '', socio_porcentaje float NOT NULL DEFAULT 0,
    FRECUENCIA_PRIMA citext NOT NULL DEFAULT 'PA', aplica_vacaciones_c citext NOT NULL DEFAULT 'SI',
    aplica_vacaciones_s citext NOT NULL DEFAULT 'SI', vales_despensa_fpago int NOT NULL DEFAULT 0,
    aplica_integridad citext NOT NULL DEFAULT 'SI', FINI_BAJA citext NOT NULL DEFAULT 'SI',
    SALARIO_MINIMO float NOT NULL DEFAULT 0, TIPO_PERSONAL citext NOT NULL DEFAULT '',
    AUMENTO_SALARIO float NOT NULL DEFAULT 0, DIAS_PAGO int NOT NULL DEFAULT 1,
    APLICA_STAFFING citext NOT NULL DEFAULT 'NO', VALOR_STAFFING int NOT NULL DEFAULT 0,
    TIPO_NOMINA citext NOT NULL DEFAULT '', APLICA_UMA citext NOT NULL DEFAULT 'NO',
    AUMENTO_UMA float NOT NULL DEFAULT 0, TIPO_CONTRATO citext NOT NULL DEFAULT 'Todos',
    PRIMARY KEY (CLAVE_COMPANIA, CLAVE_SUCURSAL, EJERCICIO)
);

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoCompanias_()
RETURNS TABLE (clave_compania citext, nombre_compania citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT e.cve153, e.txt204, e.cve153 || ' - ' || e.txt204 FROM dbENC102 e WHERE e.cve153 IS NOT NULL ORDER BY e.cve153
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCriteriosISR_()
RETURNS TABLE (clave citext, descripcion citext)
LANGUAGE sql STABLE AS $f$ SELECT c.CLAVE, c.DESCRIPCION FROM dbCRITERIOSISR c ORDER BY c.CLAVE $f$;

CREATE OR REPLACE FUNCTION sp_CAT_GetModoOperacion_()
RETURNS TABLE (clave citext, descripcion citext)
LANGUAGE sql STABLE AS $f$ SELECT m.CLAVE, m.DESCRIPCION FROM dbMODOOPERACION m ORDER BY m.CLAVE $f$;

-- @OPERACION A: las sucursales sin parámetros; otra: todas las de la empresa. La clave vacía son los parámetros de
-- la empresa, que el cálculo toma para las sucursales que no tienen los suyos.
CREATE OR REPLACE FUNCTION sp_CAT_GetSucursalesPrm_(clave_empresa citext, operacion citext)
RETURNS TABLE (cve16 citext, txt12 citext)
LANGUAGE sql STABLE AS $f$
    SELECT a.cve16, a.txt12 FROM (
        SELECT ''::citext AS cve16, '(EMPRESA) TODAS LAS SUCURSALES'::citext AS txt12
        UNION ALL
        SELECT s.cve16, s.cve16 || ' - ' || COALESCE(s.txt12, '') FROM dbENC7 s WHERE s.clave_empresa = $1) a
     WHERE CASE WHEN $2 = 'A' THEN NOT EXISTS (SELECT 1 FROM dbPARAMS02 p WHERE p.CLAVE_COMPANIA = $1 AND p.CLAVE_SUCURSAL = a.cve16)
                ELSE a.cve16 <> '' OR EXISTS (SELECT 1 FROM dbPARAMS02 p WHERE p.CLAVE_COMPANIA = $1 AND p.CLAVE_SUCURSAL = '') END
     ORDER BY a.cve16
$f$;

-- 'T': los ejercicios con proyección más el anterior, el actual y el siguiente.
CREATE OR REPLACE FUNCTION sp_GetEjercicioParamsProy_(tipo citext, ejercicio int DEFAULT 0)
RETURNS TABLE (ejercicio int)
LANGUAGE sql STABLE AS $f$
    SELECT e FROM (SELECT p.EJERCICIO AS e FROM dbPARAMS02_PROY p WHERE $1 = 'T' OR p.EJERCICIO = $2
                   UNION SELECT extract(year FROM now())::int + g FROM generate_series(-1, 1) g) a ORDER BY e
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_PARAMETROS_GetParametros2_(clave_compania citext, clave_sucursal citext)
RETURNS TABLE (clave_compania citext, clave_sucursal citext, minimo_df float, sindicalizados citext, cuota_sindical_c float,
    cuota_sindical_p float, inscripcion_sindical float, segurovida_sindicato float, segurovida_confianza float,
    vales_despensa_sp float, vales_despensa_sc float, vales_despensa_cp float, vales_despensa_cc float,
    fondo_ahorro_sp float, fondo_ahorro_sc float, fondo_ahorro_cp float, fondo_ahorro_cc float,
    premio_puntual_sp float, premio_puntual_sc float, premio_puntual_cp float, premio_puntual_cc float,
    premio_asistencia_sp float, premio_asistencia_sc float, premio_asistencia_cp float,
    premio_asistencia_cc float, factor_subcidio float, prima_dominical float, primadom_automatica boolean,
    cuartos_extras float, descuento_comedor boolean, alimentos float, nopaga_fondo_depto citext,
    nopaga_fondo_puesto citext, polizaseguro_infonavit float, valor_2psn float, conceptos_prevision citext,
    pago_confianza boolean, tipo_corte_aus citext, tipo_corte_vac citext, tipo_corte_inca citext,
    clave_formulario citext, nopaga_primadominical_depto citext, nopaga_primadominical_puesto citext,
    nopaga_primadominical_tt citext, valor_ietu float, tipo_cambio float, tipo_prima_vacacional citext,
    dias_proyecta float, dias_aplica citext, tipo_trabajador citext, pago_vigencia citext, ispt_proyecta float,
    subsidio_incap int, uma_diario float, uma_mensual float, uma_anual float, zona citext, aplica_consn citext,
    conceptos_2psn citext, pago_sindical boolean, paga_complemento_ptu float, importe_complemento_ptu float,
    trab_p_punt citext, trab_p_asis citext, modo_operacion citext, socio_activo citext, socio_porcentaje float,
    frecuencia_prima citext, aplica_vacaciones_c citext, aplica_vacaciones_s citext, vales_despensa_fpago int,
    aplica_integridad citext, fini_baja citext, minimo_zona float)
LANGUAGE sql STABLE AS $f$
    SELECT v.CLAVE_COMPANIA, v.CLAVE_SUCURSAL, v.minimo_df, v.SINDICALIZADOS, v.cuota_sindical_c, v.cuota_sindical_p,
           v.inscripcion_sindical, v.seguroVida_sindicato, v.seguroVida_confianza, v.vales_despensa_Sp,
           v.vales_despensa_Sc, v.vales_despensa_Cp, v.vales_despensa_Cc, v.fondo_ahorro_Sp, v.fondo_ahorro_Sc,
           v.fondo_ahorro_Cp, v.fondo_ahorro_Cc, v.premio_puntual_Sp, v.premio_puntual_Sc, v.premio_puntual_Cp,
           v.premio_puntual_Cc, v.premio_asistencia_Sp, v.premio_asistencia_Sc, v.premio_asistencia_Cp,
           v.premio_asistencia_Cc, v.factor_subcidio, v.prima_dominical, v.primaDom_automatica, v.cuartos_extras,
           v.descuento_comedor, v.alimentos, v.noPaga_fondo_Depto, v.noPaga_fondo_Puesto, v.polizaSeguro_infonavit,
           v.valor_2pSn, v.conceptos_prevision, v.pago_confianza, v.tipo_corte_aus, v.tipo_corte_vac, v.tipo_corte_inca,
           v.CLAVE_FORMULARIO, v.noPaga_primaDominical_Depto, v.noPaga_primaDominical_Puesto,
           v.noPaga_primaDominical_TT, v.valor_IETU, v.tipo_cambio, v.tipo_prima_vacacional, v.dias_proyecta,
           v.Dias_Aplica, v.Tipo_Trabajador, v.pago_vigencia, v.ispt_proyecta, v.subsidio_incap, v.UMA_DIARIO,
           v.UMA_MENSUAL, v.UMA_ANUAL, v.zona, v.APLICA_CONSN, v.conceptos_2pSn, v.pago_sindical,
           v.Paga_Complemento_PTU, v.Importe_Complemento_PTU, v.trab_p_punt, v.trab_p_asis, v.modo_operacion,
           v.socio_activo, v.socio_porcentaje, v.FRECUENCIA_PRIMA, v.aplica_vacaciones_c, v.aplica_vacaciones_s,
           v.vales_despensa_fpago, v.aplica_integridad, v.FINI_BAJA, v.minimo_zona
      FROM calc_parametros_v v WHERE v.CLAVE_COMPANIA = $1 AND v.CLAVE_SUCURSAL = $2 ORDER BY v.ID LIMIT 1
$f$;

-- La proyección del ejercicio; si no la hay, los parámetros de la sucursal con los datos de proyección en cero y la
-- primera nómina de la empresa.
CREATE OR REPLACE FUNCTION sp_CLS_PARAMETROS_GetParametrosProyeccion_(clave_compania citext, clave_sucursal citext, ejercicio int)
RETURNS TABLE (clave_compania citext, clave_sucursal citext, minimo_df float, sindicalizados citext, cuota_sindical_c float,
    cuota_sindical_p float, inscripcion_sindical float, segurovida_sindicato float, segurovida_confianza float,
    vales_despensa_sp float, vales_despensa_sc float, vales_despensa_cp float, vales_despensa_cc float,
    fondo_ahorro_sp float, fondo_ahorro_sc float, fondo_ahorro_cp float, fondo_ahorro_cc float,
    premio_puntual_sp float, premio_puntual_sc float, premio_puntual_cp float, premio_puntual_cc float,
    premio_asistencia_sp float, premio_asistencia_sc float, premio_asistencia_cp float,
    premio_asistencia_cc float, factor_subcidio float, prima_dominical float, primadom_automatica boolean,
    cuartos_extras float, descuento_comedor boolean, alimentos float, nopaga_fondo_depto citext,
    nopaga_fondo_puesto citext, polizaseguro_infonavit float, valor_2psn float, conceptos_prevision citext,
    pago_confianza boolean, tipo_corte_aus citext, tipo_corte_vac citext, tipo_corte_inca citext,
    clave_formulario citext, nopaga_primadominical_depto citext, nopaga_primadominical_puesto citext,
    nopaga_primadominical_tt citext, valor_ietu float, tipo_cambio float, tipo_prima_vacacional citext,
    dias_proyecta float, dias_aplica citext, tipo_trabajador citext, pago_vigencia citext, ispt_proyecta float,
    subsidio_incap int, uma_diario float, uma_mensual float, uma_anual float, zona citext, aplica_consn citext,
    conceptos_2psn citext, pago_sindical boolean, paga_complemento_ptu float, importe_complemento_ptu float,
    trab_p_punt citext, trab_p_asis citext, modo_operacion citext, socio_activo citext, socio_porcentaje float,
    frecuencia_prima citext, aplica_vacaciones_c citext, aplica_vacaciones_s citext, vales_despensa_fpago int,
    aplica_integridad citext, fini_baja citext, minimo_zona float, ejercicio int, salario_minimo float,
    tipo_personal citext, aumento_salario float, dias_pago int, aplica_staffing citext, valor_staffing int,
    tipo_nomina citext, aplica_uma citext, aumento_uma float, tipo_contrato citext)
LANGUAGE sql STABLE AS $f$
    SELECT p.CLAVE_COMPANIA, p.CLAVE_SUCURSAL, p.minimo_df, p.SINDICALIZADOS, p.cuota_sindical_c, p.cuota_sindical_p,
           p.inscripcion_sindical, p.seguroVida_sindicato, p.seguroVida_confianza, p.vales_despensa_Sp,
           p.vales_despensa_Sc, p.vales_despensa_Cp, p.vales_despensa_Cc, p.fondo_ahorro_Sp, p.fondo_ahorro_Sc,
           p.fondo_ahorro_Cp, p.fondo_ahorro_Cc, p.premio_puntual_Sp, p.premio_puntual_Sc, p.premio_puntual_Cp,
           p.premio_puntual_Cc, p.premio_asistencia_Sp, p.premio_asistencia_Sc, p.premio_asistencia_Cp,
           p.premio_asistencia_Cc, p.factor_subcidio, p.prima_dominical, p.primaDom_automatica, p.cuartos_extras,
           p.descuento_comedor, p.alimentos, p.noPaga_fondo_Depto, p.noPaga_fondo_Puesto, p.polizaSeguro_infonavit,
           p.valor_2pSn, p.conceptos_prevision, p.pago_confianza, p.tipo_corte_aus, p.tipo_corte_vac, p.tipo_corte_inca,
           p.CLAVE_FORMULARIO, p.noPaga_primaDominical_Depto, p.noPaga_primaDominical_Puesto,
           p.noPaga_primaDominical_TT, p.valor_IETU, p.tipo_cambio, p.tipo_prima_vacacional, p.dias_proyecta,
           p.Dias_Aplica, p.Tipo_Trabajador, p.pago_vigencia, p.ispt_proyecta, p.subsidio_incap, p.UMA_DIARIO,
           p.UMA_MENSUAL, p.UMA_ANUAL, p.zona, p.APLICA_CONSN, p.conceptos_2pSn, p.pago_sindical,
           p.Paga_Complemento_PTU, p.Importe_Complemento_PTU, p.trab_p_punt, p.trab_p_asis, p.modo_operacion,
           p.socio_activo, p.socio_porcentaje, p.FRECUENCIA_PRIMA, p.aplica_vacaciones_c, p.aplica_vacaciones_s,
           p.vales_despensa_fpago, p.aplica_integridad, p.FINI_BAJA,
           (SELECT z.minimo_zona FROM calc_parametros_v z LIMIT 1), p.EJERCICIO, p.SALARIO_MINIMO, p.TIPO_PERSONAL,
           p.AUMENTO_SALARIO, p.DIAS_PAGO, p.APLICA_STAFFING, p.VALOR_STAFFING, p.TIPO_NOMINA, p.APLICA_UMA,
           p.AUMENTO_UMA, p.TIPO_CONTRATO
      FROM dbPARAMS02_PROY p WHERE p.CLAVE_COMPANIA = $1 AND p.CLAVE_SUCURSAL = $2 AND p.EJERCICIO = $3
    UNION ALL
    (SELECT v.CLAVE_COMPANIA, v.CLAVE_SUCURSAL, v.minimo_df, v.SINDICALIZADOS, v.cuota_sindical_c, v.cuota_sindical_p,
               v.inscripcion_sindical, v.seguroVida_sindicato, v.seguroVida_confianza, v.vales_despensa_Sp,
               v.vales_despensa_Sc, v.vales_despensa_Cp, v.vales_despensa_Cc, v.fondo_ahorro_Sp, v.fondo_ahorro_Sc,
               v.fondo_ahorro_Cp, v.fondo_ahorro_Cc, v.premio_puntual_Sp, v.premio_puntual_Sc, v.premio_puntual_Cp,
               v.premio_puntual_Cc, v.premio_asistencia_Sp, v.premio_asistencia_Sc, v.premio_asistencia_Cp,
               v.premio_asistencia_Cc, v.factor_subcidio, v.prima_dominical, v.primaDom_automatica, v.cuartos_extras,
               v.descuento_comedor, v.alimentos, v.noPaga_fondo_Depto, v.noPaga_fondo_Puesto, v.polizaSeguro_infonavit,
               v.valor_2pSn, v.conceptos_prevision, v.pago_confianza, v.tipo_corte_aus, v.tipo_corte_vac, v.tipo_corte_inca,
               v.CLAVE_FORMULARIO, v.noPaga_primaDominical_Depto, v.noPaga_primaDominical_Puesto,
               v.noPaga_primaDominical_TT, v.valor_IETU, v.tipo_cambio, v.tipo_prima_vacacional, v.dias_proyecta,
               v.Dias_Aplica, v.Tipo_Trabajador, v.pago_vigencia, v.ispt_proyecta, v.subsidio_incap, v.UMA_DIARIO,
               v.UMA_MENSUAL, v.UMA_ANUAL, v.zona, v.APLICA_CONSN, v.conceptos_2pSn, v.pago_sindical,
               v.Paga_Complemento_PTU, v.Importe_Complemento_PTU, v.trab_p_punt, v.trab_p_asis, v.modo_operacion,
               v.socio_activo, v.socio_porcentaje, v.FRECUENCIA_PRIMA, v.aplica_vacaciones_c, v.aplica_vacaciones_s,
               v.vales_despensa_fpago, v.aplica_integridad, v.FINI_BAJA, v.minimo_zona, $3, 0::float, ''::citext, 0::float,
               1::int, 'NO'::citext, 0::int,
               COALESCE((SELECT MIN(n.cve63) FROM dbENC46 n WHERE n.clave_empresa = $1), ''), 'NO'::citext, 0::float, 'Todos'::citext
          FROM calc_parametros_v v WHERE v.CLAVE_COMPANIA = $1 AND v.CLAVE_SUCURSAL = $2
           AND NOT EXISTS (SELECT 1 FROM dbPARAMS02_PROY q WHERE q.CLAVE_COMPANIA = $1 AND q.CLAVE_SUCURSAL = $2 AND q.EJERCICIO = $3)
         ORDER BY v.ID LIMIT 1)
$f$;

-- Alta o cambio de los parámetros de la sucursal (un renglón por empresa y sucursal). Los conceptos de IETU se
-- marcan en el catálogo de conceptos (dbENC49.APLICA_IETU), de donde los lee sp_CLS_CATALOGOS_GetConceptosAplicanIETU_.
CREATE OR REPLACE FUNCTION sp_CLS_PARAMETROS_InsertParametros2_(clave_compania citext, clave_sucursal citext, sindicalizados citext, cuota_sindical_c float, cuota_sindical_p float,
    inscripcion_sindical float, segurovida_sindicato float, segurovida_confianza float, vales_despensa_sp float,
    vales_despensa_sc float, vales_despensa_cp float, vales_despensa_cc float, fondo_ahorro_sp float, fondo_ahorro_sc float,
    fondo_ahorro_cp float, fondo_ahorro_cc float, premio_puntual_sp float, premio_puntual_sc float, premio_puntual_cp float,
    premio_puntual_cc float, premio_asistencia_sp float, premio_asistencia_sc float, premio_asistencia_cp float,
    premio_asistencia_cc float, factor_subcidio float, prima_dominical float, primadom_automatica boolean,
    cuartos_extras float, descuento_comedor boolean, alimentos float, nopaga_fondo_depto citext, nopaga_fondo_puesto citext,
    polizaseguro_infonavit float, conceptos_2psn citext, valor_2psn float, conceptos_prevision citext, usuario citext,
    pago_confianza int, tipo_corte_ause citext, tipo_corte_vaca citext, tipo_corte_incap citext, clave_formulario citext,
    nopaga_primadominical_depto citext, nopaga_primadominical_puesto citext, nopaga_primadominical_tt citext,
    conceptos_ietu citext, valor_ietu float, tipo_cambio float, tipo_prima_vacacional citext, dias_proyecta float,
    dias_aplica citext, tipo_trabajador citext, pago_vigencia citext, ispt_proyecta int, paga_complemento_ptu int,
    importe_complemento_ptu float, trab_p_punt citext, trab_p_asis citext, modo_operacion citext, socio_activo citext,
    socio_porcentaje float, pago_sindical boolean, aplica_vaca_c citext, aplica_vaca_s citext, valesformapago int,
    aplica_integridad citext, subsidio_incap int, frecuencia_prima citext, aplica_consn citext, finibaja citext DEFAULT 'SI')
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE
    id_par int;
BEGIN
    SELECT p.ID INTO id_par FROM dbPARAMS02 p WHERE p.CLAVE_COMPANIA = clave_compania AND p.CLAVE_SUCURSAL = clave_sucursal;
    IF id_par IS NULL THEN
        SELECT COALESCE(MAX(p.ID), 0) + 1 INTO id_par FROM dbPARAMS02 p;
        INSERT INTO dbPARAMS02 (ID, CLAVE_COMPANIA, CLAVE_SUCURSAL) OVERRIDING SYSTEM VALUE VALUES (id_par, clave_compania, clave_sucursal);
    END IF;
    UPDATE dbPARAMS02 SET SINDICALIZADOS = sindicalizados, cuota_sindical_c = cuota_sindical_c, cuota_sindical_p = cuota_sindical_p,
           inscripcion_sindical = inscripcion_sindical, seguroVida_sindicato = segurovida_sindicato,
           seguroVida_confianza = segurovida_confianza, vales_despensa_Sp = vales_despensa_sp,
           vales_despensa_Sc = vales_despensa_sc, vales_despensa_Cp = vales_despensa_cp,
           vales_despensa_Cc = vales_despensa_cc, fondo_ahorro_Sp = fondo_ahorro_sp, fondo_ahorro_Sc = fondo_ahorro_sc,
           fondo_ahorro_Cp = fondo_ahorro_cp, fondo_ahorro_Cc = fondo_ahorro_cc, premio_puntual_Sp = premio_puntual_sp,
           premio_puntual_Sc = premio_puntual_sc, premio_puntual_Cp = premio_puntual_cp,
           premio_puntual_Cc = premio_puntual_cc, premio_asistencia_Sp = premio_asistencia_sp,
           premio_asistencia_Sc = premio_asistencia_sc, premio_asistencia_Cp = premio_asistencia_cp,
           premio_asistencia_Cc = premio_asistencia_cc, factor_subcidio = factor_subcidio,
           prima_dominical = prima_dominical, primaDom_automatica = primadom_automatica,
           cuartos_extras = cuartos_extras, descuento_comedor = descuento_comedor, alimentos = alimentos,
           noPaga_fondo_Depto = nopaga_fondo_depto, noPaga_fondo_Puesto = nopaga_fondo_puesto,
           polizaSeguro_infonavit = polizaseguro_infonavit, valor_2pSn = valor_2psn,
           conceptos_prevision = conceptos_prevision, pago_confianza = pago_confianza <> 0,
           tipo_corte_aus = tipo_corte_ause, tipo_corte_vac = tipo_corte_vaca, tipo_corte_inca = tipo_corte_incap,
           CLAVE_FORMULARIO = clave_formulario, noPaga_primaDominical_Depto = nopaga_primadominical_depto,
           noPaga_primaDominical_Puesto = nopaga_primadominical_puesto,
           noPaga_primaDominical_TT = nopaga_primadominical_tt, valor_IETU = valor_ietu, tipo_cambio = tipo_cambio,
           tipo_prima_vacacional = tipo_prima_vacacional, dias_proyecta = dias_proyecta, Dias_Aplica = dias_aplica,
           Tipo_Trabajador = tipo_trabajador, pago_vigencia = pago_vigencia, ispt_proyecta = ispt_proyecta,
           subsidio_incap = subsidio_incap, APLICA_CONSN = aplica_consn, conceptos_2pSn = conceptos_2psn,
           pago_sindical = pago_sindical, Paga_Complemento_PTU = paga_complemento_ptu,
           Importe_Complemento_PTU = importe_complemento_ptu, trab_p_punt = trab_p_punt, trab_p_asis = trab_p_asis,
           modo_operacion = modo_operacion, socio_activo = socio_activo, socio_porcentaje = socio_porcentaje,
           FRECUENCIA_PRIMA = frecuencia_prima, aplica_vacaciones_c = aplica_vaca_c,
           aplica_vacaciones_s = aplica_vaca_s, vales_despensa_fpago = valesformapago,
           aplica_integridad = aplica_integridad, FINI_BAJA = finibaja
     WHERE ID = id_par;
    UPDATE dbENC49 c SET APLICA_IETU = CASE WHEN c.cve93 = ANY (regexp_split_to_array(trim(COALESCE(conceptos_ietu, '')), '[ ,;]+'))
                                           THEN 'SI' ELSE 'NO' END;
END
$f$;

-- La proyección del ejercicio: el juego completo de parámetros más los datos de la proyección.
CREATE OR REPLACE FUNCTION sp_CLS_PARAMETROS_InsertParametrosProyeccion_(clave_compania citext, clave_sucursal citext, sindicalizados citext, cuota_sindical_c float, cuota_sindical_p float,
    inscripcion_sindical float, segurovida_sindicato float, segurovida_confianza float, vales_despensa_sp float,
    vales_despensa_sc float, vales_despensa_cp float, vales_despensa_cc float, fondo_ahorro_sp float, fondo_ahorro_sc float,
    fondo_ahorro_cp float, fondo_ahorro_cc float, premio_puntual_sp float, premio_puntual_sc float, premio_puntual_cp float,
    premio_puntual_cc float, premio_asistencia_sp float, premio_asistencia_sc float, premio_asistencia_cp float,
    premio_asistencia_cc float, factor_subcidio float, prima_dominical float, primadom_automatica boolean,
    cuartos_extras float, descuento_comedor boolean, alimentos float, nopaga_fondo_depto citext, nopaga_fondo_puesto citext,
    polizaseguro_infonavit float, conceptos_2psn citext, valor_2psn float, conceptos_prevision citext, usuario citext,
    pago_confianza int, tipo_corte_ause citext, tipo_corte_vaca citext, tipo_corte_incap citext, clave_formulario citext,
    nopaga_primadominical_depto citext, nopaga_primadominical_puesto citext, nopaga_primadominical_tt citext,
    conceptos_ietu citext, valor_ietu float, tipo_cambio float, tipo_prima_vacacional citext, dias_proyecta float,
    dias_aplica citext, tipo_trabajador citext, pago_vigencia citext, ispt_proyecta int, paga_complemento_ptu int,
    importe_complemento_ptu float, trab_p_punt citext, trab_p_asis citext, modo_operacion citext, socio_activo citext,
    socio_porcentaje float, pago_sindical boolean, aplica_vaca_c citext, aplica_vaca_s citext, valesformapago int,
    aplica_integridad citext, subsidio_incap int, frecuencia_prima citext, aplica_consn citext, ejercicio int, salmin float,
    personal citext, aumento_sueldo float, dias_pago int, aplicastaffing citext, valorstaffing int, tiponomina citext,
    aplicauma citext, aumento_uma float, tipo_contrato citext)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
BEGIN
    INSERT INTO dbPARAMS02_PROY (CLAVE_COMPANIA, CLAVE_SUCURSAL, EJERCICIO) VALUES (clave_compania, clave_sucursal, ejercicio)
    ON CONFLICT DO NOTHING;
    UPDATE dbPARAMS02_PROY p SET SINDICALIZADOS = sindicalizados, cuota_sindical_c = cuota_sindical_c, cuota_sindical_p = cuota_sindical_p,
           inscripcion_sindical = inscripcion_sindical, seguroVida_sindicato = segurovida_sindicato,
           seguroVida_confianza = segurovida_confianza, vales_despensa_Sp = vales_despensa_sp,
           vales_despensa_Sc = vales_despensa_sc, vales_despensa_Cp = vales_despensa_cp,
           vales_despensa_Cc = vales_despensa_cc, fondo_ahorro_Sp = fondo_ahorro_sp, fondo_ahorro_Sc = fondo_ahorro_sc,
           fondo_ahorro_Cp = fondo_ahorro_cp, fondo_ahorro_Cc = fondo_ahorro_cc, premio_puntual_Sp = premio_puntual_sp,
           premio_puntual_Sc = premio_puntual_sc, premio_puntual_Cp = premio_puntual_cp,
           premio_puntual_Cc = premio_puntual_cc, premio_asistencia_Sp = premio_asistencia_sp,
           premio_asistencia_Sc = premio_asistencia_sc, premio_asistencia_Cp = premio_asistencia_cp,
           premio_asistencia_Cc = premio_asistencia_cc, factor_subcidio = factor_subcidio,
           prima_dominical = prima_dominical, primaDom_automatica = primadom_automatica,
           cuartos_extras = cuartos_extras, descuento_comedor = descuento_comedor, alimentos = alimentos,
           noPaga_fondo_Depto = nopaga_fondo_depto, noPaga_fondo_Puesto = nopaga_fondo_puesto,
           polizaSeguro_infonavit = polizaseguro_infonavit, valor_2pSn = valor_2psn,
           conceptos_prevision = conceptos_prevision, pago_confianza = pago_confianza <> 0,
           tipo_corte_aus = tipo_corte_ause, tipo_corte_vac = tipo_corte_vaca, tipo_corte_inca = tipo_corte_incap,
           CLAVE_FORMULARIO = clave_formulario, noPaga_primaDominical_Depto = nopaga_primadominical_depto,
           noPaga_primaDominical_Puesto = nopaga_primadominical_puesto,
           noPaga_primaDominical_TT = nopaga_primadominical_tt, valor_IETU = valor_ietu, tipo_cambio = tipo_cambio,
           tipo_prima_vacacional = tipo_prima_vacacional, dias_proyecta = dias_proyecta, Dias_Aplica = dias_aplica,
           Tipo_Trabajador = tipo_trabajador, pago_vigencia = pago_vigencia, ispt_proyecta = ispt_proyecta,
           subsidio_incap = subsidio_incap, APLICA_CONSN = aplica_consn, conceptos_2pSn = conceptos_2psn,
           pago_sindical = pago_sindical, Paga_Complemento_PTU = paga_complemento_ptu,
           Importe_Complemento_PTU = importe_complemento_ptu, trab_p_punt = trab_p_punt, trab_p_asis = trab_p_asis,
           modo_operacion = modo_operacion, socio_activo = socio_activo, socio_porcentaje = socio_porcentaje,
           FRECUENCIA_PRIMA = frecuencia_prima, aplica_vacaciones_c = aplica_vaca_c,
           aplica_vacaciones_s = aplica_vaca_s, vales_despensa_fpago = valesformapago,
           aplica_integridad = aplica_integridad, SALARIO_MINIMO = salmin, TIPO_PERSONAL = personal,
           AUMENTO_SALARIO = aumento_sueldo, DIAS_PAGO = dias_pago, APLICA_STAFFING = aplicastaffing,
           VALOR_STAFFING = valorstaffing, TIPO_NOMINA = tiponomina, APLICA_UMA = aplicauma, AUMENTO_UMA = aumento_uma,
           TIPO_CONTRATO = tipo_contrato
     WHERE p.CLAVE_COMPANIA = clave_compania AND p.CLAVE_SUCURSAL = clave_sucursal AND p.EJERCICIO = ejercicio;
END
$f$;

CREATE OR REPLACE FUNCTION sp_HELP_GetLinkURLVideo_(proyecto citext, pantalla citext, secuencia int)
RETURNS TABLE (link_url citext)
LANGUAGE sql STABLE AS $f$
    SELECT h.LINK_URL FROM dbHELP_VIDEOS h WHERE h.PROYECTO = $1 AND h.PANTALLA = $2 AND h.SECUENCIA = $3
$f$;

INSERT INTO dbCRITERIOSISR (CLAVE, DESCRIPCION) VALUES ('0', 'NO PROYECTA'), ('1', 'PROYECTA AL MES'), ('2', 'PROYECTA AL AÑO')
ON CONFLICT DO NOTHING;
INSERT INTO dbMODOOPERACION (CLAVE, DESCRIPCION) VALUES ('A', 'ASALARIADOS'), ('C', 'CONTRATO POR HONORARIOS')
ON CONFLICT DO NOTHING;
