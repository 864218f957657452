-- Lo que CONTABILIDAD (041) lee al abrir sus pantallas en la base del sistema (esquema espirit):
--   NI900010 (clave 90, interfase contable) y NI930010 (clave 93, póliza electrónica).
--   dbPOLIZA_Path                                          carpeta de salida de la póliza (TomaRuta: select * from
--                                                           dbPOLIZA_Path; un renglón, path_archivo)
--   sp_CLS_CONTABILIDAD_GetPathArchivo_(@path)             ActualizaRuta: guarda la carpeta elegida
--   sp_rpt_GetPeriodosByTipoNominaEmpresa_(@TIPO_NOMINA, @CVEEMPRESA)  claves de periodo del tipo de nómina
-- y, de 014 (LORVAVEX.ESPIRIT), los que esas pantallas llaman y que db/ aún no tenía:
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

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoTiposNomina_Pfl_(usuario citext, cveempresa citext)
RETURNS TABLE (CLAVE_NOMINA citext, descripcion citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT e.cve63, e.txt60, e.cve63 || ' - ' || e.txt60 FROM dbENC46 e
     WHERE e.NUM_DOC > 0 AND e.clave_empresa = $2 ORDER BY e.cve63
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoSucursalesUUID_(usuario citext, cveempresa citext)
RETURNS TABLE (clave_sucursal citext, nombre_sucursal citext, clave_compania citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT s.cve16, s.txt12, s.clave_empresa, s.cve16 || ' - ' || s.txt12 FROM dbENC7 s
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
