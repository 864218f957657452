-- Lo que CONTABILIDAD (041) lee al abrir sus pantallas en la base del sistema (esquema espirit):
--   NI900010 (clave 90, interfase contable) y NI930010 (clave 93, póliza electrónica).
--   dbPOLIZA_Path                                          carpeta de salida de la póliza (TomaRuta: select * from
--                                                           dbPOLIZA_Path; un renglón, path_archivo)
--   sp_CLS_CONTABILIDAD_GetPathArchivo_(@path)             ActualizaRuta: guarda la carpeta elegida
--   sp_rpt_GetPeriodosByTipoNominaEmpresa_(@TIPO_NOMINA, @CVEEMPRESA)  claves de periodo del tipo de nómina
-- y, de 014 (LORVAVEX.ESPIRIT), los que esas pantallas llaman:
--   sp_CLS_CATALOGOS_GetCatalogoTiposNomina_Pfl_(@USUARIO, @CVEEMPRESA)          CLS_CATALOGOS.GetCatalogoTiposNominaPfl
--   sp_CLS_CATALOGOS_GetCatalogoSucursalesUUID_(@USUARIO, @CVEEMPRESA)           CLS_CATALOGOS.GetCatalogoSucursalesUUID
--   sp_CLS_CATALOGOS_GetFrecuenciasPagoPeriodosCerradosTimbrado_(@CLAVE_EMPRESA, @TIPONOMINA)
--                                                           CLS_PERIODO.GetFrecuenciasPeriodosCerradosTimbrado
--   sp_CLS_PERIODO_GetPeriodoByClaveEmpresaTN_(@TIPO_NOMINA, @CLAVE_PERIODO, @CVEEMPRESA)
--                                                           CLS_PERIODO.GetPeriodoByClaveEmpresaTN (mismas columnas que
--                                                           sp_CLS_PERIODO_GetPeriodoActualEmpresa_ de 030_espirit.sql)
--   sp_CLS_PARAMETROS_GetParametros_(), sp_CLS_CATALOGOS_GetConceptosAplicanPSN_(), sp_CLS_CATALOGOS_GetConceptosAplicanIETU_()
--                                                           CLS_PARAMETROS.LoadParametrosSistema (tabla dbPARAMS02)
-- Tipos de nómina y periodos: dbENC46 / dbDET46 (030_espirit.sql); sucursales: dbENC7 (068_reportes.sql).
-- El perfil (@USUARIO) no limita: como en los demás catálogos _Pfl_ de db/, se listan todas las de la empresa.
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

CREATE TABLE IF NOT EXISTS dbPOLIZA_Path (
    path_archivo citext NOT NULL DEFAULT ''
);
INSERT INTO dbPOLIZA_Path (path_archivo) SELECT '' WHERE NOT EXISTS (SELECT 1 FROM dbPOLIZA_Path);

CREATE OR REPLACE FUNCTION sp_CLS_CONTABILIDAD_GetPathArchivo_(path citext)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dbPOLIZA_Path SET path_archivo = $1
$f$;

CREATE OR REPLACE FUNCTION sp_rpt_GetPeriodosByTipoNominaEmpresa_(tipo_nomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_PERIODO citext, fecha_inicial timestamp, fecha_final timestamp)
LANGUAGE sql STABLE AS $f$
    SELECT d.cve64, d.fha64, d.fha65
      FROM dbENC46 e JOIN dbDET46 d ON d.NUM_DOC = e.NUM_DOC
     WHERE e.cve63 = $1 AND e.clave_empresa = $2
     ORDER BY d.cve64
$f$;

-- Con el periodo actual del tipo de nómina y sus fechas (057 NL9I0010.MuestraPeriodo).
DROP FUNCTION IF EXISTS sp_CLS_CATALOGOS_GetCatalogoTiposNomina_Pfl_(citext, citext);
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoTiposNomina_Pfl_(usuario citext, cveempresa citext)
RETURNS TABLE (CLAVE_NOMINA citext, descripcion citext, clave_nombre citext, periodo_actual citext, fecha_inicial timestamp,
               fecha_final timestamp)
LANGUAGE sql STABLE AS $f$
    SELECT e.cve63, e.txt60, e.cve63 || ' - ' || e.txt60, e.txt61, d.fha64, d.fha65 FROM dbENC46 e
      LEFT JOIN dbDET46 d ON d.NUM_DOC = e.NUM_DOC AND d.cve64 = e.txt61
     WHERE e.NUM_DOC > 0 AND e.clave_empresa = $2 ORDER BY e.cve63
$f$;

-- DES_SUCURSAL e ID_RECIBONET (el proyecto de ReciboNET de Projects.xml) los leen REPNOM 995 (NR990015) y 99 (NR99A011).
DROP FUNCTION IF EXISTS sp_CLS_CATALOGOS_GetCatalogoSucursalesUUID_(citext, citext);
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoSucursalesUUID_(usuario citext, cveempresa citext)
RETURNS TABLE (clave_sucursal citext, nombre_sucursal citext, clave_compania citext, clave_nombre citext, des_sucursal citext,
               id_recibonet int)
LANGUAGE sql STABLE AS $f$
    SELECT s.cve16, s.txt12, s.clave_empresa, s.cve16 || ' - ' || s.txt12, s.txt12, s.ID_RECIBONET::int FROM dbENC7 s
     WHERE s.clave_empresa = $2 ORDER BY s.cve16
$f$;

-- Periodos cerrados del tipo de nómina (txt388 'CERRADO'): PERIODO es su clave, con sus fechas.
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetFrecuenciasPagoPeriodosCerradosTimbrado_(clave_empresa citext, tiponomina citext)
RETURNS TABLE (PERIODO citext, fecha_inicial timestamp, fecha_final timestamp)
LANGUAGE sql STABLE AS $f$
    SELECT d.cve64, d.fha64, d.fha65
      FROM dbENC46 e JOIN dbDET46 d ON d.NUM_DOC = e.NUM_DOC
     WHERE e.clave_empresa = $1 AND e.cve63 = $2 AND d.txt388 = 'CERRADO'
     ORDER BY d.cve64 DESC
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_PERIODO_GetPeriodoByClaveEmpresaTN_(tipo_nomina citext, clave_periodo citext, cveempresa citext)
RETURNS SETOF sp_CLS_PERIODO_GetPeriodoActualEmpresa_t
LANGUAGE sql STABLE AS $f$
    SELECT (v.periodo).* FROM vw_CLS_PERIODO_ v
     WHERE v.enc_doc > 0 AND (v.periodo).clave_nomina = $1 AND (v.periodo).clave_periodo = $2 AND v.clave_empresa = $3
     ORDER BY v.enc_doc
     LIMIT 1
$f$;

-- Parámetros del sistema (014 CLS_PARAMETROS.LoadParametrosSistema, que NI900010 carga al abrir): un renglón de
-- dbPARAMS02 con las columnas que lee; CLAVE_FORMULARIO elige el formato de póliza del cliente (vacío: estándar).
-- Cada columna trae el valor por omisión del código (0, '', false; 30.4166 días a proyectar, pago_vigencia 'SI'). Los conceptos que aplican 2% sobre nómina e IETU
-- (CONCEPTOS, lista de claves): el de IETU junta los conceptos de dbENC49 que lo aplican; el de 2% sale vacío.
CREATE TABLE IF NOT EXISTS dbPARAMS02 (
    ID                           int GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    CLAVE_COMPANIA               citext NOT NULL DEFAULT '',
    CLAVE_SUCURSAL               citext NOT NULL DEFAULT '',
    minimo_df                    float NOT NULL DEFAULT 0,
    SINDICALIZADOS               citext NOT NULL DEFAULT '',
    cuota_sindical_c             float NOT NULL DEFAULT 0,
    cuota_sindical_p             float NOT NULL DEFAULT 0,
    inscripcion_sindical         float NOT NULL DEFAULT 0,
    seguroVida_sindicato         float NOT NULL DEFAULT 0,
    seguroVida_confianza         float NOT NULL DEFAULT 0,
    vales_despensa_Sp            float NOT NULL DEFAULT 0,
    vales_despensa_Sc            float NOT NULL DEFAULT 0,
    vales_despensa_Cp            float NOT NULL DEFAULT 0,
    vales_despensa_Cc            float NOT NULL DEFAULT 0,
    fondo_ahorro_Sp              float NOT NULL DEFAULT 0,
    fondo_ahorro_Sc              float NOT NULL DEFAULT 0,
    fondo_ahorro_Cp              float NOT NULL DEFAULT 0,
    fondo_ahorro_Cc              float NOT NULL DEFAULT 0,
    premio_puntual_Sp            float NOT NULL DEFAULT 0,
    premio_puntual_Sc            float NOT NULL DEFAULT 0,
    premio_puntual_Cp            float NOT NULL DEFAULT 0,
    premio_puntual_Cc            float NOT NULL DEFAULT 0,
    premio_asistencia_Sp         float NOT NULL DEFAULT 0,
    premio_asistencia_Sc         float NOT NULL DEFAULT 0,
    premio_asistencia_Cp         float NOT NULL DEFAULT 0,
    premio_asistencia_Cc         float NOT NULL DEFAULT 0,
    factor_subcidio              float NOT NULL DEFAULT 0,
    prima_dominical              float NOT NULL DEFAULT 0,
    primaDom_automatica          boolean NOT NULL DEFAULT false,
    cuartos_extras               float NOT NULL DEFAULT 0,
    descuento_comedor            boolean NOT NULL DEFAULT false,
    alimentos                    float NOT NULL DEFAULT 0,
    noPaga_fondo_Depto           citext NOT NULL DEFAULT '',
    noPaga_fondo_Puesto          citext NOT NULL DEFAULT '',
    polizaSeguro_infonavit       float NOT NULL DEFAULT 0,
    valor_2pSn                   float NOT NULL DEFAULT 0,
    conceptos_prevision          citext NOT NULL DEFAULT '',
    pago_confianza               boolean NOT NULL DEFAULT false,
    tipo_corte_aus               citext NOT NULL DEFAULT '',
    tipo_corte_vac               citext NOT NULL DEFAULT '',
    tipo_corte_inca              citext NOT NULL DEFAULT '',
    CLAVE_FORMULARIO             citext NOT NULL DEFAULT '',
    noPaga_primaDominical_Depto  citext NOT NULL DEFAULT '',
    noPaga_primaDominical_Puesto citext NOT NULL DEFAULT '',
    noPaga_primaDominical_TT     citext NOT NULL DEFAULT '',
    valor_IETU                   float NOT NULL DEFAULT 0,
    tipo_cambio                  float NOT NULL DEFAULT 0,
    tipo_prima_vacacional        citext NOT NULL DEFAULT '',
    dias_proyecta                float NOT NULL DEFAULT 30.4166,
    Dias_Aplica                  citext NOT NULL DEFAULT '',
    Tipo_Trabajador              citext NOT NULL DEFAULT '',
    pago_vigencia                citext NOT NULL DEFAULT 'SI',
    ispt_proyecta                float NOT NULL DEFAULT 0,
    subsidio_incap               int NOT NULL DEFAULT 0,
    UMA_DIARIO                   float NOT NULL DEFAULT 0,
    UMA_MENSUAL                  float NOT NULL DEFAULT 0,
    UMA_ANUAL                    float NOT NULL DEFAULT 0,
    -- Lo demás que captura la pantalla de parámetros (CAPTURAS clave 59, NC410012; db/033_capturas_pantallas.sql):
    zona citext NOT NULL DEFAULT '', APLICA_CONSN citext NOT NULL DEFAULT 'NO', conceptos_2pSn citext NOT NULL DEFAULT '',
    pago_sindical boolean NOT NULL DEFAULT false, Paga_Complemento_PTU float NOT NULL DEFAULT 0,
    Importe_Complemento_PTU float NOT NULL DEFAULT 0, trab_p_punt citext NOT NULL DEFAULT '', trab_p_asis citext NOT NULL DEFAULT '',
    modo_operacion citext NOT NULL DEFAULT 'ASALARIADOS', socio_activo citext NOT NULL DEFAULT '', socio_porcentaje float NOT NULL DEFAULT 0,
    FRECUENCIA_PRIMA citext NOT NULL DEFAULT 'PA', aplica_vacaciones_c citext NOT NULL DEFAULT 'SI',
    aplica_vacaciones_s citext NOT NULL DEFAULT 'SI', vales_despensa_fpago int NOT NULL DEFAULT 0,
    aplica_integridad citext NOT NULL DEFAULT 'SI', FINI_BAJA citext NOT NULL DEFAULT 'SI'
);
INSERT INTO dbPARAMS02 (ID, CLAVE_FORMULARIO) OVERRIDING SYSTEM VALUE SELECT 1, '' WHERE NOT EXISTS (SELECT 1 FROM dbPARAMS02);
CREATE OR REPLACE FUNCTION sp_CLS_PARAMETROS_GetParametros_()
RETURNS TABLE (
    CLAVE_COMPANIA               citext,
    CLAVE_SUCURSAL               citext,
    minimo_df                    float,
    SINDICALIZADOS               citext,
    cuota_sindical_c             float,
    cuota_sindical_p             float,
    inscripcion_sindical         float,
    seguroVida_sindicato         float,
    seguroVida_confianza         float,
    vales_despensa_Sp            float,
    vales_despensa_Sc            float,
    vales_despensa_Cp            float,
    vales_despensa_Cc            float,
    fondo_ahorro_Sp              float,
    fondo_ahorro_Sc              float,
    fondo_ahorro_Cp              float,
    fondo_ahorro_Cc              float,
    premio_puntual_Sp            float,
    premio_puntual_Sc            float,
    premio_puntual_Cp            float,
    premio_puntual_Cc            float,
    premio_asistencia_Sp         float,
    premio_asistencia_Sc         float,
    premio_asistencia_Cp         float,
    premio_asistencia_Cc         float,
    factor_subcidio              float,
    prima_dominical              float,
    primaDom_automatica          boolean,
    cuartos_extras               float,
    descuento_comedor            boolean,
    alimentos                    float,
    noPaga_fondo_Depto           citext,
    noPaga_fondo_Puesto          citext,
    polizaSeguro_infonavit       float,
    valor_2pSn                   float,
    conceptos_prevision          citext,
    pago_confianza               boolean,
    tipo_corte_aus               citext,
    tipo_corte_vac               citext,
    tipo_corte_inca              citext,
    CLAVE_FORMULARIO             citext,
    noPaga_primaDominical_Depto  citext,
    noPaga_primaDominical_Puesto citext,
    noPaga_primaDominical_TT     citext,
    valor_IETU                   float,
    tipo_cambio                  float,
    tipo_prima_vacacional        citext,
    dias_proyecta                float,
    Dias_Aplica                  citext,
    Tipo_Trabajador              citext,
    pago_vigencia                citext,
    ispt_proyecta                float,
    subsidio_incap               int,
    UMA_DIARIO                   float,
    UMA_MENSUAL                  float,
    UMA_ANUAL                    float)
LANGUAGE sql STABLE AS $f$
    SELECT p.CLAVE_COMPANIA, p.CLAVE_SUCURSAL, p.minimo_df, p.SINDICALIZADOS, p.cuota_sindical_c, p.cuota_sindical_p, p.inscripcion_sindical, p.seguroVida_sindicato, p.seguroVida_confianza, p.vales_despensa_Sp, p.vales_despensa_Sc, p.vales_despensa_Cp, p.vales_despensa_Cc, p.fondo_ahorro_Sp, p.fondo_ahorro_Sc, p.fondo_ahorro_Cp, p.fondo_ahorro_Cc, p.premio_puntual_Sp, p.premio_puntual_Sc, p.premio_puntual_Cp, p.premio_puntual_Cc, p.premio_asistencia_Sp, p.premio_asistencia_Sc, p.premio_asistencia_Cp, p.premio_asistencia_Cc, p.factor_subcidio, p.prima_dominical, p.primaDom_automatica, p.cuartos_extras, p.descuento_comedor, p.alimentos, p.noPaga_fondo_Depto, p.noPaga_fondo_Puesto, p.polizaSeguro_infonavit, p.valor_2pSn, p.conceptos_prevision, p.pago_confianza, p.tipo_corte_aus, p.tipo_corte_vac, p.tipo_corte_inca, p.CLAVE_FORMULARIO, p.noPaga_primaDominical_Depto, p.noPaga_primaDominical_Puesto, p.noPaga_primaDominical_TT, p.valor_IETU, p.tipo_cambio, p.tipo_prima_vacacional, p.dias_proyecta, p.Dias_Aplica, p.Tipo_Trabajador, p.pago_vigencia, p.ispt_proyecta, p.subsidio_incap, p.UMA_DIARIO, p.UMA_MENSUAL, p.UMA_ANUAL
      FROM dbPARAMS02 p ORDER BY p.ID LIMIT 1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetConceptosAplicanPSN_()
RETURNS TABLE (CONCEPTOS citext)
LANGUAGE sql STABLE AS $f$
    SELECT ''::citext
$f$;

-- Los conceptos que aplican IETU los marca la captura de conceptos y de parámetros (dbENC49.APLICA_IETU, 033).
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetConceptosAplicanIETU_()
RETURNS TABLE (CONCEPTOS citext)
LANGUAGE sql STABLE AS $f$
    SELECT COALESCE(string_agg(c.cve93, ',' ORDER BY c.cve93), '')::citext FROM dbENC49 c WHERE c.APLICA_IETU = 'SI'
$f$;

-- =========================================================================================================
-- Pólizas de nómina (claves 90, 91, 92 y 93). Tablas nuevas:
--   dbCUENTAS_CONTABLES         cuentas de cada concepto (CLAVE_CONCEPTO, CLAVE_CENTRO: el centro de costos o '' para
--                               todos): cuenta_cargo y cuenta_credito. Cada importe de un concepto se carga a su
--                               cuenta de cargo y se abona a su cuenta de crédito (una percepción: gasto contra
--                               sueldos por pagar; una deducción: sueldos por pagar contra el pasivo retenido), así
--                               la póliza cuadra concepto por concepto. Los conceptos que la póliza pide
--                               (dbENC49.APLICA_POLIZA 'SI') y no tienen cuenta detienen la interfase (APLICA 'N').
--   dbRECIBOS_TIMBRADOS         los recibos de nómina timbrados por trabajador y periodo (UUID, total pagado)
--   RECIBOGENERALCONFIG         configuración general de recibos (idGuardataProject) que lee 014
--                               CLS_GruposComprobantesBAL.GetRecibosIdGuardata por el proyecto de Projects.xml
--   dbPOLIZA_ELECTRONICA_TRAB   / dbPOLIZA_ELECTRONICA  la última póliza electrónica generada (trabajadores contra
--                               sus UUID; renglones de la póliza), que leen los dos Get sin parámetros (NI930011)
--   dbPOLIZA_ELECTRONICA_GPO    el grupo de UUID (eFact_GruposComprobantes de 072) de cada póliza electrónica
-- La nómina de un periodo es la abierta (dbTRABNOMI_ACT, 067) más las cerradas (dbTRABNOMI_HIS, 083), con el
-- trabajador (sucursal cve111, departamento cve109, puesto cve110, centro de costos cve342) y el concepto (dbENC49:
-- txt79 descripción, cve94 P/D/C) en poliza_nomina_() (función: esas tablas se cargan después de este archivo); los conceptos de cálculo (C) con cuenta son
-- provisiones (origen 'NP'), los demás nómina ('N').
-- =========================================================================================================
CREATE TABLE IF NOT EXISTS dbCUENTAS_CONTABLES (
    CLAVE_CONCEPTO citext NOT NULL,
    CLAVE_CENTRO   citext NOT NULL DEFAULT '',
    cuenta_cargo   citext NOT NULL DEFAULT '',
    cuenta_credito citext NOT NULL DEFAULT '',
    PRIMARY KEY (CLAVE_CONCEPTO, CLAVE_CENTRO)
);
CREATE TABLE IF NOT EXISTS dbRECIBOS_TIMBRADOS (
    CLAVE_EMPRESA    citext NOT NULL,
    TIPO_NOMINA      citext NOT NULL,
    CLAVE_PERIODO    citext NOT NULL,
    CLAVE_TRABAJADOR citext NOT NULL,
    UUID             citext NOT NULL,
    TOTAL            numeric(18,2) NOT NULL DEFAULT 0,
    FECHA_TIMBRADO   timestamp NULL,
    ID_RECIBONET     int NOT NULL DEFAULT 1,
    PRIMARY KEY (CLAVE_EMPRESA, TIPO_NOMINA, CLAVE_PERIODO, CLAVE_TRABAJADOR)
);
-- Es la tabla de encabezado del book GeneralConfig de ReciboNET (059 CLS_GeneralConfigBAL), cuyo instalador le
-- pone su renglón; sin él, GetRecibosIdGuardata lee 0.
CREATE TABLE IF NOT EXISTS RECIBOGENERALCONFIG (
    CVE_ENC int NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, FHA_ALTA timestamp NULL, FHA_CAMBIO timestamp NULL,
    USUARIO citext NULL, Version int NULL, TipoInterfaz int NULL, idGuardataProject int NOT NULL DEFAULT 0,
    IsAutomaticSending2Guardata smallint NULL, PrintOrderPrincipal citext NULL, PrintOrderSecundary citext NULL
);
CREATE TABLE IF NOT EXISTS dbPOLIZA_ELECTRONICA_TRAB (
    CLAVE_TRABAJADOR citext NOT NULL,
    NOM_TRB          citext NULL,
    TOTAL_PAGADO     numeric(18,2) NOT NULL DEFAULT 0,
    UUID             citext NOT NULL DEFAULT '',
    UUID_PAGADO      numeric(18,2) NOT NULL DEFAULT 0,
    DIFERENCIA       numeric(18,2) NOT NULL DEFAULT 0,
    ID_RECIBONET     int NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS dbPOLIZA_ELECTRONICA (
    RENGLON               int NOT NULL,
    FECHA                 timestamp NULL,
    CUENTA                citext NULL,
    DEPTO                 citext NULL,
    ReferenciaDescripcion citext NULL,
    CARGOS                numeric(18,2) NOT NULL DEFAULT 0,
    CREDITOS              numeric(18,2) NOT NULL DEFAULT 0,
    ReferenciaNumerica    int NULL,
    FechaPagoFactura      timestamp NULL,
    SerieReferencia       citext NULL,
    OrigenPoliza          citext NULL,
    MONIVA                numeric(18,2) NOT NULL DEFAULT 0,
    TOTFAC                numeric(18,2) NOT NULL DEFAULT 0,
    UUID                  citext NULL
);
CREATE TABLE IF NOT EXISTS dbPOLIZA_ELECTRONICA_GPO (
    CLAVE_EMPRESA citext NOT NULL,
    TIPO_NOMINA   citext NOT NULL,
    CLAVE_PERIODO citext NOT NULL,
    fecha_i       date NOT NULL,
    fecha_f       date NOT NULL,
    fecpol        date NOT NULL,
    AGRUPA        citext NOT NULL,
    GPOUUID       int NOT NULL,
    PRIMARY KEY (CLAVE_EMPRESA, TIPO_NOMINA, CLAVE_PERIODO, fecha_i, fecha_f, fecpol, AGRUPA)
);

CREATE OR REPLACE FUNCTION poliza_nomina_()
RETURNS TABLE (clave_empresa citext, CLAVE_NOMINA citext, CLAVE_PERIODO citext, CLAVE_TRABAJADOR citext, nombre citext,
               CLAVE_SUCURSAL citext, CLAVE_DEPTO citext, CLAVE_PUESTO citext, CLAVE_CENTRO citext, CLAVE_CONCEPTO citext,
               descripcion citext, tipo citext, aplica_poliza citext, total float, cuenta_cargo citext, cuenta_credito citext,
               origen citext, fecha_inicial timestamp, fecha_final timestamp, fecha_pago timestamp)
LANGUAGE sql STABLE AS $f$
    SELECT n.clave_empresa, n.CLAVE_NOMINA, n.CLAVE_PERIODO, n.CLAVE_TRABAJADOR,
           trim(coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, ''))::citext AS nombre,
           t.cve111 AS CLAVE_SUCURSAL, t.cve109 AS CLAVE_DEPTO, t.cve110 AS CLAVE_PUESTO,
           coalesce(t.cve342, '')::citext AS CLAVE_CENTRO, n.CLAVE_CONCEPTO, k.txt79 AS descripcion, k.cve94 AS tipo,
           coalesce(k.APLICA_POLIZA, 'NO')::citext AS aplica_poliza, n.TOTAL AS total,
           c.cuenta_cargo, c.cuenta_credito,
           (CASE WHEN k.cve94 = 'C' THEN 'NP' ELSE 'N' END)::citext AS origen,
           d.fha64 AS fecha_inicial, d.fha65 AS fecha_final, coalesce(d.Fecha_Pago, d.fha65) AS fecha_pago
      FROM (SELECT a.CLAVE_TRABAJADOR, a.clave_empresa, a.CLAVE_NOMINA, a.CLAVE_PERIODO, a.CLAVE_CONCEPTO, a.TOTAL
              FROM dbTRABNOMI_ACT a
            UNION ALL
            SELECT h.CLAVE_TRABAJADOR, h.clave_empresa, h.CLAVE_NOMINA, h.CLAVE_PERIODO, h.CLAVE_CONCEPTO, h.TOTAL
              FROM dbTRABNOMI_HIS h WHERE NOT h.DESACUMULADO) n
      JOIN dbENC77 t ON t.cve107 = n.CLAVE_TRABAJADOR AND t.cve340 = n.clave_empresa AND t.NUM_DOC > 0
      LEFT JOIN LATERAL (SELECT e.txt79, e.cve94, e.APLICA_POLIZA FROM dbENC49 e WHERE e.cve93 = n.CLAVE_CONCEPTO
                          ORDER BY e.CVE_ENC LIMIT 1) k ON true
      LEFT JOIN LATERAL (SELECT x.cuenta_cargo, x.cuenta_credito FROM dbCUENTAS_CONTABLES x
                          WHERE x.CLAVE_CONCEPTO = n.CLAVE_CONCEPTO AND x.CLAVE_CENTRO IN (coalesce(t.cve342, ''), '')
                          ORDER BY x.CLAVE_CENTRO DESC LIMIT 1) c ON true
      LEFT JOIN dbENC46 p ON p.clave_empresa = n.clave_empresa AND p.cve63 = n.CLAVE_NOMINA AND p.NUM_DOC > 0
      LEFT JOIN dbDET46 d ON d.NUM_DOC = p.NUM_DOC AND d.cve64 = n.CLAVE_PERIODO
     WHERE n.TOTAL <> 0
$f$;

-- Renglones de póliza (uno por cuenta, centro y concepto): el cargo a cuenta_cargo y el abono a cuenta_credito.
CREATE OR REPLACE FUNCTION poliza_renglones_(empresa citext, tiponomina citext, periodo citext, fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (fecha timestamp, cuenta citext, cargo numeric, credito numeric, CLAVE_CENTRO citext, CLAVE_CONCEPTO citext,
               descripcion citext, origen citext, fecha_pago timestamp, CLAVE_PERIODO citext)
LANGUAGE sql STABLE AS $f$
    WITH v AS (
        SELECT * FROM poliza_nomina_() v
         WHERE (coalesce($1, '') = '' OR v.clave_empresa = $1) AND (coalesce($2, '') = '' OR v.CLAVE_NOMINA = $2)
           AND (CASE WHEN coalesce($3, '') <> '' THEN v.CLAVE_PERIODO = $3
                     ELSE v.fecha_final::date BETWEEN $4::date AND $5::date END)
           AND v.cuenta_cargo IS NOT NULL
    )
    SELECT max(v.fecha_final), v.cuenta_cargo, round(sum(v.total)::numeric, 2), 0::numeric, v.CLAVE_CENTRO, v.CLAVE_CONCEPTO,
           max(v.descripcion), max(v.origen), max(v.fecha_pago), min(v.CLAVE_PERIODO)
      FROM v GROUP BY v.cuenta_cargo, v.CLAVE_CENTRO, v.CLAVE_CONCEPTO
    UNION ALL
    SELECT max(v.fecha_final), v.cuenta_credito, 0::numeric, round(sum(v.total)::numeric, 2), v.CLAVE_CENTRO, v.CLAVE_CONCEPTO,
           max(v.descripcion), max(v.origen), max(v.fecha_pago), min(v.CLAVE_PERIODO)
      FROM v GROUP BY v.cuenta_credito, v.CLAVE_CENTRO, v.CLAVE_CONCEPTO
$f$;

-- @TIPOPOLIZA 0 nómina (el periodo), 1 finiquitos (pagados en el mes @MES de @EJERCICIO), 2 sindicalizados (la
-- nómina de los periodos que terminan en ese mes): existe 'SI' / 'NO'.
CREATE OR REPLACE FUNCTION sp_CLS_CONTABILIDAD_GetValidaPeriodo_(tipopoliza int, cveper citext, fechai timestamp,
    fechaf timestamp, mes int, ejercicio int)
RETURNS TABLE (existe citext)
LANGUAGE sql STABLE AS $f$
    SELECT (CASE WHEN CASE $1
                      WHEN 0 THEN EXISTS (SELECT 1 FROM poliza_nomina_() v WHERE v.CLAVE_PERIODO = $2)
                      WHEN 1 THEN EXISTS (SELECT 1 FROM dbFINIQUITOS f WHERE extract(year FROM f.FECHA_PAGO) = $6
                                             AND extract(month FROM f.FECHA_PAGO) = $5)
                      ELSE EXISTS (SELECT 1 FROM poliza_nomina_() v WHERE extract(year FROM v.fecha_final) = $6
                                      AND extract(month FROM v.fecha_final) = $5)
                      END
                 THEN 'SI' ELSE 'NO' END)::citext
$f$;

-- 'N' si algún concepto que aplica a póliza (dbENC49.APLICA_POLIZA 'SI') tiene importe en el periodo y no tiene
-- cuenta; si no, 'S'.
CREATE OR REPLACE FUNCTION sp_CLS_CONTABILIDAD_GetCuentasConceptos_(tipopoliza int, cveper citext, fechai timestamp, fechaf timestamp)
RETURNS TABLE (APLICA citext)
LANGUAGE sql STABLE AS $f$
    SELECT (CASE WHEN EXISTS (SELECT 1 FROM poliza_nomina_() v
                               WHERE v.aplica_poliza = 'SI' AND v.cuenta_cargo IS NULL
                                 AND (CASE WHEN $1 = 0 THEN v.CLAVE_PERIODO = $2
                                           ELSE v.fecha_final::date BETWEEN $3::date AND $4::date END))
                 THEN 'N' ELSE 'S' END)::citext
$f$;

-- Póliza estándar (ENL_OK.dbf): diario 'NOM', referencia numérica = la clave del periodo.
CREATE OR REPLACE FUNCTION sp_CLS_CONTABILIDAD_GetPolizaNominaEstandar_(clave_tiponomina citext, clave_periodo citext,
    fecha_i timestamp, fecha_f timestamp, cveempresa citext)
RETURNS TABLE (fecha timestamp, cuenta citext, cargo numeric, credito numeric, CLAVE_CENTRO citext, diario citext,
               descripcion citext, referencia_n int)
LANGUAGE sql STABLE AS $f$
    SELECT r.fecha, r.cuenta, r.cargo, r.credito, r.CLAVE_CENTRO, 'NOM'::citext, left(r.descripcion, 30)::citext,
           (CASE WHEN r.CLAVE_PERIODO ~ '^[0-9]+$' THEN r.CLAVE_PERIODO::int ELSE 0 END)
      FROM poliza_renglones_($5, $1, $2, $3, $4) r
     ORDER BY r.CLAVE_CONCEPTO, r.credito, r.cuenta
$f$;

-- Detalle por trabajador y concepto del periodo (botón Detalle de NI900010, a Excel).
CREATE OR REPLACE FUNCTION sp_CLS_CONTABILIDAD_GetPolizaNominaActual_(clave_periodo citext, fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_COMPANIA citext, CLAVE_SUCURSAL citext, CLAVE_DEPTO citext,
               CLAVE_PUESTO citext, CLAVE_CENTRO citext, CLAVE_CONCEPTO citext, total numeric, cargo numeric,
               credito numeric, cuenta_cargo citext, cuenta_credito citext, fecha timestamp, tipo_poliza citext,
               descripcion citext, origen citext)
LANGUAGE sql STABLE AS $f$
    SELECT v.CLAVE_TRABAJADOR, v.clave_empresa, v.CLAVE_SUCURSAL, v.CLAVE_DEPTO, v.CLAVE_PUESTO, v.CLAVE_CENTRO,
           v.CLAVE_CONCEPTO, round(v.total::numeric, 2), round(v.total::numeric, 2), round(v.total::numeric, 2),
           v.cuenta_cargo, v.cuenta_credito, v.fecha_final, 'NOMINA'::citext, v.descripcion, v.origen
      FROM poliza_nomina_() v
     WHERE v.CLAVE_PERIODO = $1
     ORDER BY v.clave_empresa, v.CLAVE_TRABAJADOR, v.CLAVE_CONCEPTO
$f$;

-- Póliza mensual en texto (clave 91): la nómina de los periodos que terminan entre @fecha_i y @fecha_f. cargo es el
-- importe del renglón con signo (negativo en los abonos, como lo lee el archivo: sólo escribe renglones con importe) y
-- credito el abono; diario 'N'.
CREATE OR REPLACE FUNCTION sp_CLS_CONTABILIDAD_GetPolizaNominaActualFile_mes_(mes citext, fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (fecha timestamp, cuenta citext, cargo numeric, credito numeric, CLAVE_CENTRO citext, diario citext,
               descripcion citext, origen citext)
LANGUAGE sql STABLE AS $f$
    SELECT r.fecha, r.cuenta, r.cargo - r.credito, r.credito, r.CLAVE_CENTRO, 'N'::citext,
           (upper(coalesce($1, '')) || ' ' || r.descripcion)::citext, r.origen
      FROM poliza_renglones_('', '', '', $2, $3) r
     ORDER BY r.CLAVE_CONCEPTO, r.credito, r.cuenta
$f$;

-- Póliza GARVEREX (clave 92): un REGISTRO de 77 posiciones por renglón: fecha yyyyMMdd (8), cuenta (20), centro de
-- costos (6), C cargo / A abono (1), importe con dos decimales y ceros a la izquierda (15), descripción (27). Nómina del
-- periodo de las sucursales de @filtroSucursales ("('MTY','GDL')"); con @cveNomina 'F', los finiquitos pagados entre
-- @FecIni y @FecFin, cerrados (@EdoFiniquito 0) o activos (1), a las cuentas del concepto 'FINIQUITO'. Con @aplicacom
-- 'SI' se agrega la comisión (@Comision % de las percepciones) a las cuentas del concepto 'COMISION', si las tiene.
CREATE OR REPLACE FUNCTION sp_POL_GetPolizaGARVEREX_(clave_empresa citext, filtrosucursales citext, cvenomina citext,
    cveperiodo citext, edofiniquito int, fecini timestamp, fecfin timestamp, comision float, operacion int,
    aplicacom citext, tipopoliza int)
RETURNS TABLE (REGISTRO citext)
LANGUAGE sql STABLE AS $f$
    WITH v AS (
        SELECT v.fecha_final AS fecha, v.cuenta_cargo, v.cuenta_credito, v.CLAVE_CENTRO, v.CLAVE_CONCEPTO, v.descripcion,
               v.total, v.tipo
          FROM poliza_nomina_() v
         WHERE coalesce($3, '') <> 'F' AND v.clave_empresa = $1 AND v.CLAVE_NOMINA = $3 AND v.CLAVE_PERIODO = $4
           AND v.CLAVE_SUCURSAL = ANY (calc_claves_filtro($2)) AND v.cuenta_cargo IS NOT NULL
        UNION ALL
        SELECT f.FECHA_PAGO, c.cuenta_cargo, c.cuenta_credito, f.CLAVE_CENTRO, 'FINIQUITO', 'FINIQUITO ' || f.CLAVE_TRABAJADOR,
               f.TOTAL_PAGO, 'P'
          FROM dbFINIQUITOS f JOIN dbCUENTAS_CONTABLES c ON c.CLAVE_CONCEPTO = 'FINIQUITO' AND c.CLAVE_CENTRO = ''
         WHERE $3 = 'F' AND f.CLAVE_COMPANIA = $1 AND f.CLAVE_SUCURSAL = ANY (calc_claves_filtro($2))
           AND f.FECHA_PAGO::date BETWEEN $6::date AND $7::date AND (CASE WHEN $5 = 0 THEN f.ACTIVO = 0 ELSE f.ACTIVO <> 0 END)
    ), g AS (
        SELECT max(v.fecha) AS fecha, v.cuenta_cargo, v.cuenta_credito, v.CLAVE_CENTRO, v.CLAVE_CONCEPTO,
               max(v.descripcion) AS descripcion, sum(v.total) AS total
          FROM v GROUP BY v.cuenta_cargo, v.cuenta_credito, v.CLAVE_CENTRO, v.CLAVE_CONCEPTO
        UNION ALL
        SELECT max(v.fecha), c.cuenta_cargo, c.cuenta_credito, '', 'COMISION', 'COMISION', sum(v.total) * $8 / 100
          FROM v JOIN dbCUENTAS_CONTABLES c ON c.CLAVE_CONCEPTO = 'COMISION' AND c.CLAVE_CENTRO = ''
         WHERE upper(coalesce($10, '')) = 'SI' AND v.tipo = 'P'
         GROUP BY c.cuenta_cargo, c.cuenta_credito
    ), r AS (
        SELECT g.*, 'C' AS mov, g.cuenta_cargo AS cuenta, 1 AS orden FROM g
        UNION ALL
        SELECT g.*, 'A', g.cuenta_credito, 2 FROM g
    )
    SELECT (to_char(r.fecha, 'YYYYMMDD') || rpad(r.cuenta, 20) || rpad(r.CLAVE_CENTRO, 6) || r.mov
            || lpad(to_char(round(r.total::numeric, 2), 'FM999999999990.00'), 15, '0') || rpad(coalesce(r.descripcion, ''), 27))::citext
      FROM r WHERE round(r.total::numeric, 2) <> 0
     ORDER BY r.CLAVE_CONCEPTO, r.orden
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Póliza electrónica (clave 93, NI930010 -> NI930011): la nómina de un periodo cerrado (o los finiquitos, @TIPO_NOMINA
-- 'F', pagados entre @fecha_i y @fecha_f) de las sucursales de @CADSUC, cada trabajador con el UUID de su recibo
-- timbrado (dbRECIBOS_TIMBRADOS; el finiquito trae el suyo en dbFINIQUITOS): lo pagado (percepciones menos
-- deducciones) contra lo timbrado, con la diferencia y ERROR 'SI' si falta un UUID o algo no cuadra. La póliza
-- agrupa por @AGRUPA (Empresa, Sucursal, Centro de Costo, Division, Departamento, Puesto o Detalle Trabajador, que
-- lleva su UUID en cada renglón) los cargos y abonos de las cuentas de los conceptos; SINF (Archivo XLS): fecha de
-- póliza @fecpol, referencia numérica el periodo, fecha de pago @fecpago, origen 'NOM'.
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CLS_CONTABILIDAD_GeneraPolizaElectronica_(clave_empresa citext, tipo_nomina citext,
    clave_periodo citext, cadsuc citext, fecha_i timestamp, fecha_f timestamp, agrupa citext, interfase int,
    fecpol timestamp, fecpago timestamp)
RETURNS void
LANGUAGE plpgsql AS $f$
BEGIN
    DELETE FROM dbPOLIZA_ELECTRONICA_TRAB;
    DELETE FROM dbPOLIZA_ELECTRONICA;
    CREATE TEMP TABLE IF NOT EXISTS pol_el_t (CLAVE_TRABAJADOR citext, CLAVE_SUCURSAL citext, CLAVE_CENTRO citext,
        CLAVE_DEPTO citext, CLAVE_PUESTO citext, CLAVE_CONCEPTO citext, descripcion citext, tipo citext, total numeric,
        cuenta_cargo citext, cuenta_credito citext) ON COMMIT DROP;
    DELETE FROM pol_el_t;
    IF $2 = 'F' THEN
        INSERT INTO pol_el_t
        SELECT f.CLAVE_TRABAJADOR, f.CLAVE_SUCURSAL, f.CLAVE_CENTRO, f.CLAVE_DEPTO, f.CLAVE_PUESTO, 'FINIQUITO', 'FINIQUITO',
               'P', f.TOTAL_PAGO, c.cuenta_cargo, c.cuenta_credito
          FROM dbFINIQUITOS f LEFT JOIN dbCUENTAS_CONTABLES c ON c.CLAVE_CONCEPTO = 'FINIQUITO' AND c.CLAVE_CENTRO = ''
         WHERE f.CLAVE_COMPANIA = $1 AND f.CLAVE_SUCURSAL = ANY (calc_claves_filtro($4))
           AND f.FECHA_PAGO::date BETWEEN $5::date AND $6::date;
        INSERT INTO dbPOLIZA_ELECTRONICA_TRAB (CLAVE_TRABAJADOR, NOM_TRB, TOTAL_PAGADO, UUID, UUID_PAGADO, DIFERENCIA, ID_RECIBONET)
        SELECT f.CLAVE_TRABAJADOR, f.nombre, f.TOTAL_PAGO, f.UUID, (CASE WHEN f.UUID <> '' THEN f.TOTAL_PAGO ELSE 0 END),
               (CASE WHEN f.UUID <> '' THEN 0 ELSE f.TOTAL_PAGO END), 1
          FROM dbFINIQUITOS f
         WHERE f.CLAVE_COMPANIA = $1 AND f.CLAVE_SUCURSAL = ANY (calc_claves_filtro($4))
           AND f.FECHA_PAGO::date BETWEEN $5::date AND $6::date;
    ELSE
        INSERT INTO pol_el_t
        SELECT v.CLAVE_TRABAJADOR, v.CLAVE_SUCURSAL, v.CLAVE_CENTRO, v.CLAVE_DEPTO, v.CLAVE_PUESTO, v.CLAVE_CONCEPTO,
               v.descripcion, v.tipo, v.total, v.cuenta_cargo, v.cuenta_credito
          FROM poliza_nomina_() v
         WHERE v.clave_empresa = $1 AND v.CLAVE_NOMINA = $2 AND v.CLAVE_PERIODO = $3
           AND v.CLAVE_SUCURSAL = ANY (calc_claves_filtro($4));
        INSERT INTO dbPOLIZA_ELECTRONICA_TRAB (CLAVE_TRABAJADOR, NOM_TRB, TOTAL_PAGADO, UUID, UUID_PAGADO, DIFERENCIA, ID_RECIBONET)
        SELECT n.CLAVE_TRABAJADOR, max(t.nombre), n.pagado, coalesce(r.UUID, ''), coalesce(r.TOTAL, 0),
               n.pagado - coalesce(r.TOTAL, 0), coalesce(r.ID_RECIBONET, 0)
          FROM (SELECT p.CLAVE_TRABAJADOR, round(sum(CASE p.tipo WHEN 'P' THEN p.total WHEN 'D' THEN -p.total ELSE 0 END)::numeric, 2) AS pagado
                  FROM pol_el_t p GROUP BY p.CLAVE_TRABAJADOR) n
          JOIN (SELECT DISTINCT v.CLAVE_TRABAJADOR, v.nombre FROM poliza_nomina_() v WHERE v.clave_empresa = $1) t
            ON t.CLAVE_TRABAJADOR = n.CLAVE_TRABAJADOR
          LEFT JOIN dbRECIBOS_TIMBRADOS r ON r.CLAVE_EMPRESA = $1 AND r.TIPO_NOMINA = $2 AND r.CLAVE_PERIODO = $3
                                         AND r.CLAVE_TRABAJADOR = n.CLAVE_TRABAJADOR
         GROUP BY n.CLAVE_TRABAJADOR, n.pagado, r.UUID, r.TOTAL, r.ID_RECIBONET;
    END IF;
    INSERT INTO dbPOLIZA_ELECTRONICA (RENGLON, FECHA, CUENTA, DEPTO, ReferenciaDescripcion, CARGOS, CREDITOS,
           ReferenciaNumerica, FechaPagoFactura, SerieReferencia, OrigenPoliza, UUID)
    SELECT row_number() OVER (ORDER BY x.grupo, x.CLAVE_CONCEPTO, x.lado, x.cuenta), $9, x.cuenta, x.grupo,
           left(x.descripcion, 40), (CASE x.lado WHEN 1 THEN x.importe ELSE 0 END), (CASE x.lado WHEN 2 THEN x.importe ELSE 0 END),
           (CASE WHEN $3 ~ '^[0-9]+$' THEN $3::int ELSE 0 END), $10, $3, 'NOM', x.uuid
      FROM (SELECT (CASE $7 WHEN 'Sucursal' THEN p.CLAVE_SUCURSAL WHEN 'Centro de Costo' THEN p.CLAVE_CENTRO
                            WHEN 'Division' THEN p.CLAVE_CENTRO WHEN 'Departamento' THEN p.CLAVE_DEPTO
                            WHEN 'Puesto' THEN p.CLAVE_PUESTO WHEN 'Detalle Trabajador' THEN p.CLAVE_TRABAJADOR
                            ELSE $1 END)::citext AS grupo,
                   p.CLAVE_CONCEPTO, s.lado, (CASE s.lado WHEN 1 THEN p.cuenta_cargo ELSE p.cuenta_credito END) AS cuenta,
                   max(p.descripcion) AS descripcion, round(sum(p.total)::numeric, 2) AS importe,
                   (CASE WHEN $7 = 'Detalle Trabajador' THEN max(w.UUID) ELSE '' END)::citext AS uuid
              FROM pol_el_t p CROSS JOIN (VALUES (1), (2)) s(lado)
              LEFT JOIN dbPOLIZA_ELECTRONICA_TRAB w ON w.CLAVE_TRABAJADOR = p.CLAVE_TRABAJADOR
             WHERE p.cuenta_cargo IS NOT NULL
             GROUP BY 1, p.CLAVE_CONCEPTO, s.lado, 4) x
     WHERE x.importe <> 0;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CONTABILIDAD_GetPolizaElectronicaTrabajadores_()
RETURNS TABLE (CLAVE_TRABAJADOR citext, NOM_TRB citext, TOTAL_PAGADO numeric, UUID citext, UUID_PAGADO numeric,
               DIFERENCIA numeric, SUMA_NOMINA numeric, SUMA_UUID numeric, SUMA_DIFERENCIA numeric, ERROR citext,
               ID_RECIBONET int)
LANGUAGE sql STABLE AS $f$
    SELECT w.CLAVE_TRABAJADOR, w.NOM_TRB, w.TOTAL_PAGADO, w.UUID, w.UUID_PAGADO, w.DIFERENCIA,
           sum(w.TOTAL_PAGADO) OVER (), sum(w.UUID_PAGADO) OVER (), sum(w.DIFERENCIA) OVER (),
           (CASE WHEN bool_or(w.UUID = '' OR w.DIFERENCIA <> 0) OVER () THEN 'SI' ELSE 'NO' END)::citext,
           max(w.ID_RECIBONET) OVER ()
      FROM dbPOLIZA_ELECTRONICA_TRAB w
     ORDER BY w.CLAVE_TRABAJADOR
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CONTABILIDAD_GetPolizaElectronicaPoliza_()
RETURNS TABLE (FECHA timestamp, CUENTA citext, DEPTO citext, ReferenciaDescripcion citext, CARGOS numeric, CREDITOS numeric,
               ReferenciaNumerica int, FechaPagoFactura timestamp, SerieReferencia citext, OrigenPoliza citext,
               MONIVA numeric, TOTFAC numeric, UUID citext, TOTAL_CARGO numeric, TOTAL_CREDITO numeric, TOTAL_DIFERENCIA numeric)
LANGUAGE sql STABLE AS $f$
    SELECT p.FECHA, p.CUENTA, p.DEPTO, p.ReferenciaDescripcion, p.CARGOS, p.CREDITOS, p.ReferenciaNumerica,
           p.FechaPagoFactura, p.SerieReferencia, p.OrigenPoliza, p.MONIVA, p.TOTFAC, p.UUID,
           sum(p.CARGOS) OVER (), sum(p.CREDITOS) OVER (), sum(p.CARGOS - p.CREDITOS) OVER ()
      FROM dbPOLIZA_ELECTRONICA p
     ORDER BY p.RENGLON
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CONTABILIDAD_BuscaGpoUUIDPolizaElectronica_(clave_empresa citext, tipo_nomina citext,
    clave_periodo citext, fecha_i timestamp, fecha_f timestamp, fecpol timestamp, agrupa citext)
RETURNS TABLE (GPOUUID int)
LANGUAGE sql STABLE AS $f$
    SELECT g.GPOUUID FROM dbPOLIZA_ELECTRONICA_GPO g
     WHERE g.CLAVE_EMPRESA = $1 AND g.TIPO_NOMINA = $2 AND g.CLAVE_PERIODO = $3 AND g.fecha_i = $4::date
       AND g.fecha_f = $5::date AND g.fecpol = $6::date AND g.AGRUPA = $7
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CONTABILIDAD_AfectaGpoUUIDPolizaElectronica_(clave_empresa citext, tipo_nomina citext,
    clave_periodo citext, fecha_i timestamp, fecha_f timestamp, fecpol timestamp, agrupa citext, gpouuid int)
RETURNS TABLE (GPOUUID int)
LANGUAGE sql AS $f$
    INSERT INTO dbPOLIZA_ELECTRONICA_GPO AS g (CLAVE_EMPRESA, TIPO_NOMINA, CLAVE_PERIODO, fecha_i, fecha_f, fecpol, AGRUPA, GPOUUID)
    VALUES ($1, $2, $3, $4::date, $5::date, $6::date, $7, $8)
    ON CONFLICT (CLAVE_EMPRESA, TIPO_NOMINA, CLAVE_PERIODO, fecha_i, fecha_f, fecpol, AGRUPA) DO UPDATE SET GPOUUID = EXCLUDED.GPOUUID
    RETURNING g.GPOUUID
$f$;

-- Datos iniciales: cuentas del sueldo ('001', '01': gasto de sueldos contra sueldos por pagar) y del ISR ('501', '51':
-- sueldos por pagar contra ISR retenido) y el recibo timbrado de 0001 en el periodo cerrado 202623 (7600 - 910.43).
INSERT INTO dbCUENTAS_CONTABLES (CLAVE_CONCEPTO, CLAVE_CENTRO, cuenta_cargo, cuenta_credito) VALUES
    ('001', '', '6101-001', '2105-001'), ('01', '', '6101-001', '2105-001'),
    ('501', '', '2105-001', '2160-001'), ('51', '', '2105-001', '2160-001')
ON CONFLICT DO NOTHING;
INSERT INTO dbRECIBOS_TIMBRADOS (CLAVE_EMPRESA, TIPO_NOMINA, CLAVE_PERIODO, CLAVE_TRABAJADOR, UUID, TOTAL, FECHA_TIMBRADO, ID_RECIBONET)
VALUES ('001', '1', '202623', '0001', '6F1C2A3B-4D5E-4F60-8A71-92B3C4D5E6F7', 6689.57, '2026-12-15', 1)
ON CONFLICT DO NOTHING;
