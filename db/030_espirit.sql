-- Lo que las reglas de LORVAVEX.ESPIRIT (014) en que se apoyan los cálculos leen de la base del sistema
-- (esquema espirit): el periodo actual de un tipo de nómina, el kardex de un trabajador y las tablas de ISR y
-- subsidio. Las tablas son las de los books que ya nombra el código (SQL en línea de 014/050/067 y los
-- FieldNames de GarreVel 020/054), con las columnas base de un book (CLS_BookStructure.CreaTabla las respeta
-- y sólo agrega las que falten):
--   dbENC102              empresas             cve153 clave, txt204 nombre, txt205 RFC
--   dbENC46 / dbDET46     tipos de nómina y sus periodos (CLS_TiposNominaInfo): cve63 tipo de nómina,
--                         txt60 descripción, txt61 periodo actual, CATEGORIA, clave_empresa, tabla_ispt;
--                         periodos cve64 clave, fha64/fha65 fechas, num48 días, num49 -> dbENC45, txt388 estado,
--                         num280/num281 secuencia en el mes / secuencias del mes, fha538/fha539 corte, Ejercicio
--   dbENC45               parámetros del periodo (CLS_ParametrosInfo): cve65..cve70 inicio/fin de mes, año y
--                         bimestre ('SI'/'NO'), cve71/cve72 especial 1 y 2, cve73 mes de acumulación, Incluye_Bajas
--   dbENC5                puestos (CLS_PuestosInfo): cve10 clave, txt6 descripción, clave_empresa, clave_depto
--   dbENC77               trabajadores (CLS_ABCTrabajadoresInfo): cve107 clave, txt91/txt92/txt93 paterno, materno,
--                         nombre, cve340 empresa, cve111 sucursal, cve109 depto, cve110 puesto, cve342 centro,
--                         num65/num66/num67 sueldo diario, variable, integrado, num273 integrado Infonavit,
--                         num316 factor, fha90 ingreso, fha569 alta, fha578 baja, cve343 activo ('SI'/'NO')
--   dbENC89 / dbDET89     movimientos afiliatorios (CLS_MovAfiliatorios[DET]Info): cve139 trabajador; fha188
--                         fecha, fha189 fecha IMSS, cve144 movimiento (A alta, M modificación, B baja, R reingreso),
--                         num102/num103/num104 sueldo diario, variable, integrado, num272 integrado Infonavit
--   dbENC93 / dbDET93     tablas de impuestos (book "Tabla", CLS_Tabla[DET]Info): cve136 clave de la tabla;
--                         renglones num88 límite inferior, num89 límite superior, num90 cuota fija, num91 % sobre
--                         el excedente
-- Columnas que el código lee y que ningún FieldNames nombra van con el nombre que lee el código:
--   dbENC5.CATEGORIA, dbENC77.TIPO_FACTOR / APLICA_DEV_ISR / Fecha_Antiguedad, dbENC93.TIPO ('I' impuesto, 'S' subsidio;
--   @tipo de sp_CLS_IMPUESTOS_GetCalculoImpuestos_) y dbENC93.DESCRIPCION.
-- Claves de tabla de ISR que usa 001 (NC600011, por la primera letra de la categoría del periodo):
--   22 semanal, 33 decenal, 44 catorcenal, 55 quincenal, 66 mensual.
--
-- Procedimientos (los llaman 014 CLS_PERIODO / CLS_TRABAJADOR / CLS_IMPUESTOS):
--   sp_CLS_PERIODO_GetPeriodoActual_(@CLAVE_NOMINA)
--   sp_CLS_PERIODO_GetPeriodoActualEmpresa_(@CLAVE_NOMINA, @CVEEMPRESA)
--   sp_CLS_PERIODO_GetPeriodoActualEmpresaByEspeciales_(@CLAVE_NOMINA, @CVEEMPRESA)
--   sp_GRL_GetTrabajadorDatosGeneral_(@CLAVE_TRABAJADOR)
--   sp_GRL_GetTrabajadorDatosGeneralByFecha_(@CLAVE_TRABAJADOR, @fecha)
--   sp_GRL_GetTrabajadorPuestoCategoria_(@CLAVE_PUESTO, @CLAVE_EMPRESA, @CLAVE_DEPTO)
--   sp_CLS_IMPUESTOS_GetCalculoImpuestos_(@tipo, @tabla, @base_gravable)
--   sp_CLS_IMPUESTOS_GetTablasISR_()
--
-- Datos iniciales (entrada de prueba): empresa 001 con el tipo de nómina 1 (quincenal, tabla 55) y sus
-- periodos de diciembre de 2026 (el 202624 es el actual); empresa 002 sin tipos de nómina; tres trabajadores
-- de la 001 con su sueldo diario y sus movimientos; las tablas de ISR mensual (66) y quincenal (55) del
-- Anexo 8 de la RMF 2024 (art. 96 LISR) y el subsidio para el empleo del decreto de 2024 (mensual: $390.12
-- para ingresos hasta $9,081.00; la quincenal es esa cifra llevada a 15 días: monto y límite / 30.4 * 15).
SET search_path = espirit, compat, public;

-- ---------------------------------------------------------------------------------------------------------
-- Tablas
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbENC102 (
    CVE_ENC    int NOT NULL PRIMARY KEY,
    CVE_BLOQ   int NULL,
    NUM_DOC    int NULL,
    FHA_ALTA   timestamp NULL,
    FHA_CAMBIO timestamp NULL,
    USUARIO    citext NULL,
    cve153     citext NULL,
    txt204     citext NULL,
    txt205     citext NULL,
    -- Lo demás que captura la pantalla de empresas (CAPTURAS clave 56, NC560011; db/033_capturas_pantallas.sql):
    txt206 citext NOT NULL DEFAULT '', txt207 citext NOT NULL DEFAULT '', txt208 citext NOT NULL DEFAULT '', txt209 citext NOT NULL DEFAULT '',
    txt210 citext NOT NULL DEFAULT '', txt211 citext NOT NULL DEFAULT '', txt212 citext NOT NULL DEFAULT '', txt213 citext NOT NULL DEFAULT '',
    txt214 citext NOT NULL DEFAULT '', txt215 citext NOT NULL DEFAULT '', txt216 citext NOT NULL DEFAULT '', txt217 citext NOT NULL DEFAULT '',
    txt218 citext NOT NULL DEFAULT '', REPRESENTANTE citext NOT NULL DEFAULT '', OCUPACION citext NOT NULL DEFAULT '',
    clave_perfil citext NOT NULL DEFAULT '999', banco citext NOT NULL DEFAULT '', clave_grupo citext NOT NULL DEFAULT '',
    clave_banco citext NOT NULL DEFAULT '', clave_sucursal citext NOT NULL DEFAULT '', clave_gestora citext NOT NULL DEFAULT '',
    clave_prod_vales citext NOT NULL DEFAULT '', sucursal_kit citext NOT NULL DEFAULT '', numero_contrato citext NOT NULL DEFAULT '',
    numero_cliente citext NOT NULL DEFAULT '', cuenta_cargo citext NOT NULL DEFAULT '', clave_prod_nomina citext NOT NULL DEFAULT '',
    preferencia citext NOT NULL DEFAULT 'NO', CUENTA_CONCENTRADORA citext NOT NULL DEFAULT '', CUENTA_IVA citext NOT NULL DEFAULT '',
    IVA float NOT NULL DEFAULT 0, banco_fa citext NOT NULL DEFAULT '', contrato_fa citext NOT NULL DEFAULT '',
    subcontrato_fa citext NOT NULL DEFAULT '', NOMBRE_CORTO citext NOT NULL DEFAULT '', PREFIJO citext NOT NULL DEFAULT '',
    REPLICA_CAT citext NOT NULL DEFAULT 'NO', ORIGEN_RECURSO citext NOT NULL DEFAULT 'IP', REGIMEN_SAT citext NOT NULL DEFAULT '601',
    CC_APLICA int NOT NULL DEFAULT 0, CC_APLICADIASIG int NOT NULL DEFAULT 0, CC_APLICAFINSEM int NOT NULL DEFAULT 0,
    CC_LUN int NOT NULL DEFAULT 0, CC_MAR int NOT NULL DEFAULT 0, CC_MIE int NOT NULL DEFAULT 0, CC_JUE int NOT NULL DEFAULT 0,
    CC_VIE int NOT NULL DEFAULT 0, CC_SAB int NOT NULL DEFAULT 0, CC_DOM int NOT NULL DEFAULT 0,
    CC_HORAINI timestamp NOT NULL DEFAULT '1900-01-01 12:00', CC_HORAFIN timestamp NOT NULL DEFAULT '1900-01-01 12:00', CLAVE_AUTOMATICA int NOT NULL DEFAULT 1,
    ACTIVIDAD citext NOT NULL DEFAULT '', APLICA_CRP citext NOT NULL DEFAULT 'NO', PS_FISCAL citext NOT NULL DEFAULT 'NO',
    APLICA_UMA citext NOT NULL DEFAULT 'NO', APLICA_SEGMENTO citext NOT NULL DEFAULT 'NO', APLICA_EMPLEADOS citext NOT NULL DEFAULT 'NO',
    APLICA_DEV_ISR citext NOT NULL DEFAULT 'NO', APLICA_COBRO_SUBS citext NOT NULL DEFAULT 'NO',
    RESPETA_CVETRAB citext NOT NULL DEFAULT 'NO', CEROS_CVETRAB citext NOT NULL DEFAULT 'SI', DIGITOS_CVETRAB int NOT NULL DEFAULT 4,
    BLQBAJA citext NOT NULL DEFAULT 'NO', COMMAN float NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS dbENC45 (
    CVE_ENC          int NOT NULL PRIMARY KEY,
    CVE_BLOQ         int NULL,
    NUM_DOC          int NULL,
    FHA_ALTA         timestamp NULL,
    FHA_CAMBIO       timestamp NULL,
    USUARIO          citext NULL,
    cve65            citext NULL,
    cve66            citext NULL,
    cve67            citext NULL,
    cve68            citext NULL,
    cve69            citext NULL,
    cve70            citext NULL,
    cve71            citext NULL,
    cve72            citext NULL,
    cve73            citext NULL,
    Mes_Contable     citext NULL,
    Incluye_Bajas    citext NULL,
    Incluye_Ingresos citext NULL
);

CREATE TABLE IF NOT EXISTS dbENC46 (
    CVE_ENC       int NOT NULL PRIMARY KEY,
    CVE_BLOQ      int NULL,
    NUM_DOC       int NULL,
    FHA_ALTA      timestamp NULL,
    FHA_CAMBIO    timestamp NULL,
    USUARIO       citext NULL,
    txt60         citext NULL,
    txt61         citext NULL,
    fha62         timestamp NULL,
    fha63         timestamp NULL,
    cve63         citext NULL,
    CATEGORIA     citext NULL,
    clave_empresa citext NULL,
    refunica      citext NULL,
    tabla_ispt    citext NULL,
    -- Lo demás que captura la pantalla de frecuencias de pago y su configuración de recibos (CAPTURAS clave 52,
    -- NC520011 / NC520012; db/033_capturas_pantallas.sql):
    BLOQUEACAL citext NOT NULL DEFAULT 'NO', BLOQUEATIPO citext NOT NULL DEFAULT 'P', BLOQUEAAANT citext NOT NULL DEFAULT 'NO',
    APLICA_AVISO_AUSE citext NOT NULL DEFAULT 'NO', TOPE_AVISO_AUSE int NOT NULL DEFAULT 0, APLICA_SEPD citext NOT NULL DEFAULT 'SI',
    APLICA_SUBS citext NOT NULL DEFAULT 'SI', APLICA_MES_NAT citext NOT NULL DEFAULT 'NO', APLICA_SD_AIA citext NOT NULL DEFAULT 'NO',
    RECIBO_ORIGINAL citext NOT NULL DEFAULT '', RECIBO_COPIA citext NOT NULL DEFAULT '', RECIBOPEN_ORIGINAL citext NOT NULL DEFAULT '',
    RECIBOPEN_COPIA citext NOT NULL DEFAULT '', PREFERENCIA_RECIBO citext NOT NULL DEFAULT 'NO'
);

CREATE TABLE IF NOT EXISTS dbDET46 (
    idDet          int NOT NULL PRIMARY KEY,
    CVE_BLOQ       int NULL,
    CVE_ENC        int NULL,
    NUM_DOC        int NULL,
    FHA_ALTA       timestamp NULL,
    FHA_CAMBIO     timestamp NULL,
    USUARIO        citext NULL,
    cve64          citext NULL,
    fha64          timestamp NULL,
    fha65          timestamp NULL,
    num48          float NULL,
    num49          float NULL,
    txt388         citext NULL,
    num280         float NULL,
    num281         float NULL,
    fha538         timestamp NULL,
    fha539         timestamp NULL,
    Ejercicio      int NULL,
    Dias_Bim       int NULL,
    Cerrado_Omitir citext NULL,
    Fecha_Pago     timestamp NULL
);

CREATE TABLE IF NOT EXISTS dbENC5 (
    CVE_ENC       int NOT NULL PRIMARY KEY,
    CVE_BLOQ      int NULL,
    NUM_DOC       int NULL,
    FHA_ALTA      timestamp NULL,
    FHA_CAMBIO    timestamp NULL,
    USUARIO       citext NULL,
    cve10         citext NULL,
    txt6          citext NULL,
    clave_empresa citext NULL,
    clave_depto   citext NULL,
    CATEGORIA     citext NULL
);

CREATE TABLE IF NOT EXISTS dbENC77 (
    CVE_ENC          int NOT NULL PRIMARY KEY,
    CVE_BLOQ         int NULL,
    NUM_DOC          int NULL,
    FHA_ALTA         timestamp NULL,
    FHA_CAMBIO       timestamp NULL,
    USUARIO          citext NULL,
    fha90            timestamp NULL,
    txt91            citext NULL,
    txt92            citext NULL,
    txt93            citext NULL,
    cve107           citext NULL,
    cve109           citext NULL,
    cve110           citext NULL,
    cve111           citext NULL,
    num65            float NULL,
    num66            float NULL,
    num67            float NULL,
    num273           float NULL,
    num316           float NULL,
    txt123           citext NULL,
    cve329           citext NULL,
    cve340           citext NULL,
    cve342           citext NULL,
    cve343           citext NULL,
    fha569           timestamp NULL,
    fha578           timestamp NULL,
    ANTIGUEDAD       float NULL,
    sueldo_mensual   float NULL,
    REQUISICION      citext NULL,
    TIPO_FACTOR      citext NULL,
    APLICA_DEV_ISR   citext NULL,
    Fecha_Antiguedad timestamp NULL,
    fha572 timestamp NULL, fha573 timestamp NULL, num336 int NULL, num337 float NULL, num338 int NULL, num339 int NULL
);

CREATE TABLE IF NOT EXISTS dbENC89 (
    CVE_ENC       int NOT NULL PRIMARY KEY,
    CVE_BLOQ      int NULL,
    NUM_DOC       int NULL,
    FHA_ALTA      timestamp NULL,
    FHA_CAMBIO    timestamp NULL,
    USUARIO       citext NULL,
    cve139        citext NULL,
    txt170        citext NULL,
    txt230        citext NULL,
    txt231        citext NULL,
    clave_empresa citext NULL
);

CREATE TABLE IF NOT EXISTS dbDET89 (
    idDet      int NOT NULL PRIMARY KEY,
    CVE_BLOQ   int NULL,
    CVE_ENC    int NULL,
    NUM_DOC    int NULL,
    FHA_ALTA   timestamp NULL,
    FHA_CAMBIO timestamp NULL,
    USUARIO    citext NULL,
    fha188     timestamp NULL,
    fha189     timestamp NULL,
    cve144     citext NULL,
    cve145     citext NULL,
    txt190     citext NULL,
    num102     float NULL,
    num103     float NULL,
    num104     float NULL,
    num105     float NULL,
    num272     float NULL
);

CREATE TABLE IF NOT EXISTS dbENC93 (
    CVE_ENC     int NOT NULL PRIMARY KEY,
    CVE_BLOQ    int NULL,
    NUM_DOC     int NULL,
    FHA_ALTA    timestamp NULL,
    FHA_CAMBIO  timestamp NULL,
    USUARIO     citext NULL,
    cve136      citext NULL,
    TIPO        citext NULL,
    DESCRIPCION citext NULL
);

CREATE TABLE IF NOT EXISTS dbDET93 (
    idDet      int NOT NULL PRIMARY KEY,
    CVE_BLOQ   int NULL,
    CVE_ENC    int NULL,
    NUM_DOC    int NULL,
    FHA_ALTA   timestamp NULL,
    FHA_CAMBIO timestamp NULL,
    USUARIO    citext NULL,
    num88      float NULL,
    num89      float NULL,
    num90      float NULL,
    num91      float NULL
);

-- ---------------------------------------------------------------------------------------------------------
-- Periodo actual de un tipo de nómina y empresa: el renglón de dbDET46 cuya clave es el periodo actual
-- (txt61) del tipo de nómina, con sus parámetros de dbENC45. Las banderas 'SI'/'S' son verdaderas.
-- bimestre = bimestre de la fecha final; periodosbimestre = periodos del tipo de nómina y ejercicio que
-- terminan en ese bimestre. Sin tipo de nómina o periodo: ningún renglón.
-- ---------------------------------------------------------------------------------------------------------
-- La columna CLAVE_NOMINA que lee el código se llama como el parámetro @CLAVE_NOMINA: el resultado es un tipo.
DROP TYPE IF EXISTS sp_CLS_PERIODO_GetPeriodoActualEmpresa_t CASCADE;
CREATE TYPE sp_CLS_PERIODO_GetPeriodoActualEmpresa_t AS (
               clave_periodo citext, clave_nomina citext, fecha_inicial timestamp, fecha_final timestamp,
               fecha_corte_i timestamp, fecha_corte_f timestamp, dias int,
               mes_inicio boolean, mes_fin boolean, bimestre_inicio boolean, bimestre_fin boolean,
               anio_inicio boolean, anio_fin boolean, especial1 boolean, especial2 boolean,
               secuencia_actual int, secuencias_mes int, ejercicio int, categoria citext, bimestre int,
               periodosbimestre int, incluye_bajas citext, tabla_ispt citext, mes_acumulacion citext);
DROP TYPE IF EXISTS sp_CLS_PERIODO_GetPeriodoActualEmpresaByEspeciales_t CASCADE;
CREATE TYPE sp_CLS_PERIODO_GetPeriodoActualEmpresaByEspeciales_t AS (
               clave_periodo citext, clave_nomina citext, fecha_inicial timestamp, fecha_final timestamp,
               fecha_corte_i timestamp, fecha_corte_f timestamp, dias int,
               mes_inicio boolean, mes_fin boolean, bimestre_inicio boolean, bimestre_fin boolean,
               anio_inicio boolean, anio_fin boolean, especial1 boolean, especial2 boolean,
               secuencia_actual int, secuencias_mes int, ejercicio int, categoria citext, bimestre int,
               periodosbimestre int, incluye_bajas citext, tabla_ispt citext, mes_acumulacion citext,
               periodo_especial1 citext, periodo_especial2 citext, tipo_periodo citext);

-- Cada periodo de nómina (dbDET46) con su tipo de nómina (dbENC46) y sus parámetros (dbENC45), en la forma que
-- leen los procedimientos de CLS_PERIODO; enc_doc, periodo_actual, clave_empresa y dias_bim sirven para filtrar.
CREATE OR REPLACE VIEW vw_CLS_PERIODO_ AS
    SELECT ROW(d.cve64, e.cve63, d.fha64, d.fha65, d.fha538, d.fha539, d.num48::int,
           upper(rtrim(p.cve65)) IN ('SI', 'S'), upper(rtrim(p.cve66)) IN ('SI', 'S'),
           upper(rtrim(p.cve69)) IN ('SI', 'S'), upper(rtrim(p.cve70)) IN ('SI', 'S'),
           upper(rtrim(p.cve67)) IN ('SI', 'S'), upper(rtrim(p.cve68)) IN ('SI', 'S'),
           upper(rtrim(p.cve71)) IN ('SI', 'S'), upper(rtrim(p.cve72)) IN ('SI', 'S'),
           d.num280::int, d.num281::int, coalesce(d.Ejercicio, extract(year FROM d.fha65)::int), e.CATEGORIA,
           ((extract(month FROM d.fha65)::int + 1) / 2),
           (SELECT count(*)::int FROM dbDET46 o
             WHERE o.NUM_DOC = d.NUM_DOC
               AND coalesce(o.Ejercicio, extract(year FROM o.fha65)::int) = coalesce(d.Ejercicio, extract(year FROM d.fha65)::int)
               AND (extract(month FROM o.fha65)::int + 1) / 2 = (extract(month FROM d.fha65)::int + 1) / 2),
           p.Incluye_Bajas, e.tabla_ispt, p.cve73)::sp_CLS_PERIODO_GetPeriodoActualEmpresa_t AS periodo,
           e.NUM_DOC AS enc_doc, e.txt61 AS periodo_actual, e.clave_empresa, d.Dias_Bim AS dias_bim
      FROM dbENC46 e
      JOIN dbDET46 d ON d.NUM_DOC = e.NUM_DOC
      LEFT JOIN dbENC45 p ON p.NUM_DOC = d.num49;

CREATE OR REPLACE FUNCTION sp_CLS_PERIODO_GetPeriodoActualEmpresa_(clave_nomina citext, cveempresa citext)
RETURNS SETOF sp_CLS_PERIODO_GetPeriodoActualEmpresa_t
LANGUAGE sql STABLE AS $f$
    SELECT (v.periodo).* FROM vw_CLS_PERIODO_ v
     WHERE v.enc_doc > 0 AND (v.periodo).clave_nomina = $1 AND v.clave_empresa = $2
       AND (v.periodo).clave_periodo = v.periodo_actual
     ORDER BY v.enc_doc
     LIMIT 1
$f$;

-- El periodo actual de un tipo de nómina sin empresa (GetPeriodoActual; 067 NR9W0012): el del primer tipo de nómina
-- con esa clave.
CREATE OR REPLACE FUNCTION sp_CLS_PERIODO_GetPeriodoActual_(clave_nomina citext)
RETURNS SETOF sp_CLS_PERIODO_GetPeriodoActualEmpresa_t
LANGUAGE sql STABLE AS $f$
    SELECT (v.periodo).* FROM vw_CLS_PERIODO_ v
     WHERE v.enc_doc > 0 AND (v.periodo).clave_nomina = $1
       AND (v.periodo).clave_periodo = v.periodo_actual
     ORDER BY v.enc_doc
     LIMIT 1
$f$;

-- El mismo periodo con la clase de periodo: Periodo_Especial1/2 = 'SI'/'NO' (cve71/cve72) y Tipo_Periodo
-- NOMINA, AGUINALDO (sólo especial 1), FONDO DE AHORRO (sólo especial 2) o PTU (ambos).
CREATE OR REPLACE FUNCTION sp_CLS_PERIODO_GetPeriodoActualEmpresaByEspeciales_(clave_nomina citext, cveempresa citext)
RETURNS SETOF sp_CLS_PERIODO_GetPeriodoActualEmpresaByEspeciales_t
LANGUAGE sql STABLE AS $f$
    SELECT a.*,
           (CASE WHEN a.especial1 THEN 'SI' ELSE 'NO' END)::citext,
           (CASE WHEN a.especial2 THEN 'SI' ELSE 'NO' END)::citext,
           (CASE WHEN a.especial1 AND a.especial2 THEN 'PTU'
                 WHEN a.especial1 THEN 'AGUINALDO'
                 WHEN a.especial2 THEN 'FONDO DE AHORRO'
                 ELSE 'NOMINA' END)::citext
      FROM sp_CLS_PERIODO_GetPeriodoActualEmpresa_($1, $2) a
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Kardex básico de un trabajador (dbENC77). vigente = cve343 ('SI'/'NO').
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorDatosGeneral_(clave_trabajador citext)
RETURNS TABLE (nombre citext, paterno citext, materno citext,
               clave_compania citext, clave_sucursal citext, clave_depto citext, clave_puesto citext,
               clave_centro citext, sueldo_diario float, sueldo_integrado float, sueldo_variable float,
               sueldo_infonavit float, sueldo_mensual float, fecha_alta timestamp, fecha_ingreso timestamp,
               fecha_baja timestamp, tipo_factor citext, factor float, antiguedad float, requisicion citext,
               vigente citext)
LANGUAGE sql STABLE AS $f$
    SELECT t.txt93, t.txt91, t.txt92, t.cve340, t.cve111, t.cve109, t.cve110, t.cve342,
           t.num65, t.num67, t.num66, t.num273, t.sueldo_mensual, t.fha569, t.fha90, t.fha578,
           t.TIPO_FACTOR, t.num316, t.ANTIGUEDAD, t.REQUISICION, t.cve343
      FROM dbENC77 t
     WHERE t.NUM_DOC > 0 AND t.cve107 = $1
     ORDER BY t.NUM_DOC
     LIMIT 1
$f$;

-- El kardex a una fecha: los sueldos del último movimiento afiliatorio (dbDET89) con fecha hasta @fecha;
-- si ese movimiento es una baja, vigente = 'NO' y los sueldos son los del movimiento anterior a ella. Sin
-- movimientos hasta esa fecha: los datos del kardex. APLICA_DEV_ISR nulo vuelve 'NO' (el código lo compara).
CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorDatosGeneralByFecha_(clave_trabajador citext, fecha timestamp)
RETURNS TABLE (nombre citext, paterno citext, materno citext,
               clave_compania citext, clave_sucursal citext, clave_depto citext, clave_puesto citext,
               clave_centro citext, sueldo_diario float, sueldo_integrado float, sueldo_variable float,
               sueldo_infonavit float, sueldo_mensual float, fecha_alta timestamp, fecha_ingreso timestamp,
               fecha_baja timestamp, tipo_factor citext, factor float, antiguedad float, requisicion citext,
               vigente citext, aplica_dev_isr citext, fecha_antiguedad timestamp)
LANGUAGE sql STABLE AS $f$
    SELECT t.txt93, t.txt91, t.txt92, t.cve340, t.cve111, t.cve109, t.cve110, t.cve342,
           coalesce(s.num102, t.num65), coalesce(s.num104, t.num67), coalesce(s.num103, t.num66),
           coalesce(s.num272, t.num273), t.sueldo_mensual, t.fha569, t.fha90, t.fha578,
           t.TIPO_FACTOR, t.num316, t.ANTIGUEDAD, t.REQUISICION,
           (CASE WHEN u.cve144 IS NULL THEN t.cve343 WHEN upper(u.cve144) = 'B' THEN 'NO' ELSE 'SI' END)::citext,
           coalesce(t.APLICA_DEV_ISR, 'NO'), t.Fecha_Antiguedad
      FROM dbENC77 t
      LEFT JOIN LATERAL (SELECT d.cve144 FROM dbENC89 m JOIN dbDET89 d ON d.NUM_DOC = m.NUM_DOC
                          WHERE m.cve139 = t.cve107 AND d.fha188 <= $2
                          ORDER BY d.fha188 DESC, d.idDet DESC LIMIT 1) u ON true
      LEFT JOIN LATERAL (SELECT d.num102, d.num103, d.num104, d.num272 FROM dbENC89 m JOIN dbDET89 d ON d.NUM_DOC = m.NUM_DOC
                          WHERE m.cve139 = t.cve107 AND d.fha188 <= $2 AND upper(d.cve144) <> 'B'
                          ORDER BY d.fha188 DESC, d.idDet DESC LIMIT 1) s ON true
     WHERE t.NUM_DOC > 0 AND t.cve107 = $1
     ORDER BY t.NUM_DOC
     LIMIT 1
$f$;

-- Categoría del puesto (dbENC5) en la empresa; el puesto sin departamento vale para todos.
CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorPuestoCategoria_(clave_puesto citext, clave_empresa citext, clave_depto citext)
RETURNS TABLE (categoria citext)
LANGUAGE sql STABLE AS $f$
    SELECT p.CATEGORIA
      FROM dbENC5 p
     WHERE p.NUM_DOC > 0 AND p.cve10 = $1 AND p.clave_empresa = $2
       AND (p.clave_depto = $3 OR coalesce(p.clave_depto, '') = '')
     ORDER BY (p.clave_depto = $3) DESC NULLS LAST, p.NUM_DOC
     LIMIT 1
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Renglón de la tabla @tabla de tipo @tipo ('I' impuesto, 'S' subsidio) en que cae @base_gravable: el de
-- mayor límite inferior que no pase de la base. Una base por debajo del primer renglón: ningún renglón.
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CLS_IMPUESTOS_GetCalculoImpuestos_(tipo citext, tabla citext, base_gravable float)
RETURNS TABLE (limite_inferior float, limite_superior float, cuota_fija float, excedente float)
LANGUAGE sql STABLE AS $f$
    SELECT d.num88, d.num89, d.num90, d.num91
      FROM dbENC93 e
      JOIN dbDET93 d ON d.NUM_DOC = e.NUM_DOC
     WHERE e.NUM_DOC > 0 AND e.cve136 = $2 AND coalesce(e.TIPO, 'I') = $1 AND d.num88 <= $3
     ORDER BY d.num88 DESC
     LIMIT 1
$f$;

-- Tablas de ISR para escoger (007 NC520011: DisplayMember DESCRIPCION, ValueMember CLAVE).
CREATE OR REPLACE FUNCTION sp_CLS_IMPUESTOS_GetTablasISR_()
RETURNS TABLE (clave citext, descripcion citext)
LANGUAGE sql STABLE AS $f$
    SELECT e.cve136, e.DESCRIPCION FROM dbENC93 e
     WHERE e.NUM_DOC > 0 AND coalesce(e.TIPO, 'I') = 'I'
     ORDER BY e.cve136
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Datos iniciales
-- ---------------------------------------------------------------------------------------------------------
INSERT INTO dbENC102 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve153, txt204, txt205) VALUES
    (1, 1, '2026-01-01', 'ADMIN', '001', 'EMPRESA DE PRUEBAS SA DE CV', 'EPR010101AB1'),
    (2, 2, '2026-01-01', 'ADMIN', '002', 'EMPRESA SIN NOMINAS SA DE CV', 'ESN010101CD2')
ON CONFLICT DO NOTHING;

-- Tipo de nómina 1, quincenal, de la empresa 001; periodo actual 202624.
INSERT INTO dbENC46 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, txt60, txt61, cve63, CATEGORIA, clave_empresa, tabla_ispt) VALUES
    (1, 1, '2026-01-01', 'ADMIN', 'QUINCENAL', '202624', '1', 'QUINCENAL', '001', '55')
ON CONFLICT DO NOTHING;

-- Parámetros de los periodos de noviembre y diciembre de 2026 (el último del año cierra mes, bimestre y año).
INSERT INTO dbENC45 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve65, cve66, cve67, cve68, cve69, cve70, cve71, cve72, cve73, Incluye_Bajas) VALUES
    (21, 21, '2026-01-01', 'ADMIN', 'SI', 'NO', 'NO', 'NO', 'SI', 'NO', 'NO', 'NO', 'NOVIEMBRE', 'SI'),
    (22, 22, '2026-01-01', 'ADMIN', 'NO', 'SI', 'NO', 'NO', 'NO', 'NO', 'NO', 'NO', 'NOVIEMBRE', 'SI'),
    (23, 23, '2026-01-01', 'ADMIN', 'SI', 'NO', 'NO', 'NO', 'NO', 'NO', 'NO', 'NO', 'DICIEMBRE', 'SI'),
    (24, 24, '2026-01-01', 'ADMIN', 'NO', 'SI', 'NO', 'SI', 'NO', 'SI', 'NO', 'NO', 'DICIEMBRE', 'SI')
ON CONFLICT DO NOTHING;

INSERT INTO dbDET46 (idDet, CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve64, fha64, fha65, num48, num49, txt388, num280, num281, fha538, fha539, Ejercicio, Fecha_Pago) VALUES
    (21, 1, 1, '2026-01-01', 'ADMIN', '202621', '2026-11-01', '2026-11-15', 15, 21, 'CERRADO', 1, 2, '2026-10-27', '2026-11-10', 2026, '2026-11-13'),
    (22, 1, 1, '2026-01-01', 'ADMIN', '202622', '2026-11-16', '2026-11-30', 15, 22, 'CERRADO', 2, 2, '2026-11-11', '2026-11-25', 2026, '2026-11-30'),
    (23, 1, 1, '2026-01-01', 'ADMIN', '202623', '2026-12-01', '2026-12-15', 15, 23, 'CERRADO', 1, 2, '2026-11-26', '2026-12-10', 2026, '2026-12-15'),
    (24, 1, 1, '2026-01-01', 'ADMIN', '202624', '2026-12-16', '2026-12-31', 16, 24, 'ABIERTO', 2, 2, '2026-12-11', '2026-12-26', 2026, '2026-12-31')
ON CONFLICT DO NOTHING;

INSERT INTO dbENC5 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve10, txt6, clave_empresa, clave_depto, CATEGORIA) VALUES
    (1, 1, '2026-01-01', 'ADMIN', 'AUX', 'AUXILIAR ADMINISTRATIVO', '001', '', 'C'),
    (2, 2, '2026-01-01', 'ADMIN', 'GER', 'GERENTE', '001', '', 'D')
ON CONFLICT DO NOTHING;

-- Trabajadores de la 001: 0001 y 0002 activos, 0003 dado de baja.
INSERT INTO dbENC77 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, fha90, txt91, txt92, txt93, cve107, cve109, cve110, cve111,
                     num65, num66, num67, num273, num316, txt123, cve329, cve340, cve342, cve343, fha569, fha578,
                     ANTIGUEDAD, sueldo_mensual, REQUISICION, APLICA_DEV_ISR, Fecha_Antiguedad) VALUES
    (1, 1, '2024-01-15', 'ADMIN', '2024-01-15', 'PEREZ', 'LOPEZ', 'JUAN', '0001', 'ADM', 'AUX', 'MTY',
     500, 0, 522.74, 522.74, 1.0455, 'PELJ800101AB1', 'CONFIANZA', '001', 'CC01', 'SI', '2024-01-15', NULL,
     2, 15200, 'NO', 'SI', '2024-01-15'),
    (2, 2, '2025-03-01', 'ADMIN', '2025-03-01', 'GARCIA', 'RUIZ', 'MARIA', '0002', 'ADM', 'GER', 'MTY',
     850.5, 0, 889.18, 889.18, 1.0455, 'GARM850202CD3', 'CONFIANZA', '001', 'CC01', 'SI', '2025-03-01', NULL,
     1, 25855.2, 'NO', NULL, '2025-03-01'),
    (3, 3, '2023-06-01', 'ADMIN', '2023-06-01', 'SANCHEZ', 'DIAZ', 'PEDRO', '0003', 'ADM', 'AUX', 'MTY',
     300, 0, 313.64, 313.64, 1.0455, 'SADP900303EF4', 'SINDICALIZADO', '001', 'CC01', 'NO', '2023-06-01', '2026-06-30',
     3, 9120, 'NO', NULL, '2023-06-01')
ON CONFLICT DO NOTHING;

INSERT INTO dbENC89 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve139, txt170, txt230, txt231, clave_empresa) VALUES
    (1, 1, '2024-01-15', 'ADMIN', '0001', 'JUAN', 'PEREZ', 'LOPEZ', '001'),
    (2, 2, '2025-03-01', 'ADMIN', '0002', 'MARIA', 'GARCIA', 'RUIZ', '001'),
    (3, 3, '2023-06-01', 'ADMIN', '0003', 'PEDRO', 'SANCHEZ', 'DIAZ', '001')
ON CONFLICT DO NOTHING;

-- 0001: alta con 400, aumentos a 450 (2025-06-01) y 500 (2026-01-01); 0003: alta y baja.
INSERT INTO dbDET89 (idDet, CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, fha188, fha189, cve144, num102, num103, num104, num272) VALUES
    (1, 1, 1, '2024-01-15', 'ADMIN', '2024-01-15', '2024-01-15', 'A', 400, 0, 418.19, 418.19),
    (2, 1, 1, '2025-06-01', 'ADMIN', '2025-06-01', '2025-06-01', 'M', 450, 0, 470.47, 470.47),
    (3, 1, 1, '2026-01-01', 'ADMIN', '2026-01-01', '2026-01-01', 'M', 500, 0, 522.74, 522.74),
    (4, 2, 2, '2025-03-01', 'ADMIN', '2025-03-01', '2025-03-01', 'A', 850.5, 0, 889.18, 889.18),
    (5, 3, 3, '2023-06-01', 'ADMIN', '2023-06-01', '2023-06-01', 'A', 300, 0, 313.64, 313.64),
    (6, 3, 3, '2026-06-30', 'ADMIN', '2026-06-30', '2026-06-30', 'B', 0, 0, 0, 0)
ON CONFLICT DO NOTHING;

-- Tablas de ISR y subsidio: 1 ISR mensual (66), 2 ISR quincenal (55), 3 subsidio mensual, 4 subsidio quincenal.
INSERT INTO dbENC93 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve136, TIPO, DESCRIPCION) VALUES
    (1, 1, '2024-01-01', 'ADMIN', '66', 'I', 'ISR MENSUAL 2024 (ART. 96 LISR, ANEXO 8 RMF 2024)'),
    (2, 2, '2024-01-01', 'ADMIN', '55', 'I', 'ISR QUINCENAL 2024 (ART. 96 LISR, ANEXO 8 RMF 2024)'),
    (3, 3, '2024-01-01', 'ADMIN', '66', 'S', 'SUBSIDIO PARA EL EMPLEO MENSUAL 2024'),
    (4, 4, '2024-01-01', 'ADMIN', '55', 'S', 'SUBSIDIO PARA EL EMPLEO QUINCENAL 2024 (MENSUAL / 30.4 * 15)')
ON CONFLICT DO NOTHING;

INSERT INTO dbDET93 (idDet, CVE_ENC, NUM_DOC, num88, num89, num90, num91) VALUES
    (101, 1, 1, 0.01, 746.04, 0.00, 1.92),
    (102, 1, 1, 746.05, 6332.05, 14.32, 6.40),
    (103, 1, 1, 6332.06, 11128.01, 371.83, 10.88),
    (104, 1, 1, 11128.02, 12935.82, 893.63, 16.00),
    (105, 1, 1, 12935.83, 15487.71, 1182.88, 17.92),
    (106, 1, 1, 15487.72, 31236.49, 1640.18, 21.36),
    (107, 1, 1, 31236.50, 49233.00, 5004.12, 23.52),
    (108, 1, 1, 49233.01, 93993.90, 9236.89, 30.00),
    (109, 1, 1, 93993.91, 125325.20, 22665.17, 32.00),
    (110, 1, 1, 125325.21, 375975.61, 32691.18, 34.00),
    (111, 1, 1, 375975.62, 999999999.99, 117912.32, 35.00),
    (201, 2, 2, 0.01, 368.10, 0.00, 1.92),
    (202, 2, 2, 368.11, 3124.35, 7.05, 6.40),
    (203, 2, 2, 3124.36, 5490.75, 183.45, 10.88),
    (204, 2, 2, 5490.76, 6382.80, 441.00, 16.00),
    (205, 2, 2, 6382.81, 7641.90, 583.65, 17.92),
    (206, 2, 2, 7641.91, 15412.80, 809.25, 21.36),
    (207, 2, 2, 15412.81, 24292.65, 2469.15, 23.52),
    (208, 2, 2, 24292.66, 46378.50, 4557.75, 30.00),
    (209, 2, 2, 46378.51, 61838.10, 11183.40, 32.00),
    (210, 2, 2, 61838.11, 185514.30, 16130.55, 34.00),
    (211, 2, 2, 185514.31, 999999999.99, 58180.35, 35.00),
    (301, 3, 3, 0.01, 9081.00, 390.12, 0.00),
    (302, 3, 3, 9081.01, 999999999.99, 0.00, 0.00),
    (401, 4, 4, 0.01, 4480.76, 192.49, 0.00),
    (402, 4, 4, 4480.77, 999999999.99, 0.00, 0.00)
ON CONFLICT DO NOTHING;
