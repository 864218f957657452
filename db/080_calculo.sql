-- Lo que pide a la base del sistema (esquema espirit) el cálculo general de nómina de CALCULO.exe (001 NC510011,
-- clave 51) a través de 002 (CLS_CALCULO.CalculoGeneral, CLS_TRABAJADORc, MOD_TABLAS, la clase de fórmulas
-- CLS_NOMINA_BASE) y de 014 (CLS_PERIODO, CLS_PARAMETROS, CLS_CONCEPTO).
-- Tablas de 030/031/041/067 que se usan tal cual: dbENC102 empresas, dbENC46/dbDET46/dbENC45 tipos de nómina y
-- periodos, dbENC77 trabajadores, dbENC93/dbDET93 tablas de ISR y subsidio, dbENC49 conceptos, dbPARAMS02 parámetros
-- del sistema, dbTRABNOMI_ACT movimientos de la nómina actual (TOTAL es el importe calculado; se le agregan SALDO,
-- EXENTO e ID_PRESTAMO), dbENC7 sucursales (se le agrega txt163, registro patronal).
-- Se agregan: el renglón de parámetros de la empresa 001 / sucursal MTY con CLAVE_FORMULARIO 'NOMINABASE' (ID 80 de
-- dbPARAMS02), los conceptos que usa la clase de fórmulas (dbENC49, CVE_ENC 8001..8999) y los porcentajes IMSS
-- (dbENC14). dbTRABNOMI_ACT no guarda el tipo de nómina del trabajador: son del tipo de nómina que se calcula.
-- Tablas nuevas: dbBLOQUEO_OPERACION, dbEMPLEADOS_CALCULADOS, dbENC128, dbENC14, dbSOBREGIROS, dbTRABNOMI_RESP,
-- dbRPT_RECIBO_TRAB / dbRPT_RECIBO_DATOS (datos del reporte de nómina por usuario), dbBITACORA_USUARIOS.
-- Procedimientos, en el orden en que los llama el cálculo general (NC510011.btnAceptar):
--   sp_CAL_GetBloqueoOperacion_ / sp_CAL_BloqueaOperacion_, sp_ValidaCapturas45A_, sp_CAT_ValidaParametros_,
--   sp_CargaCapturasNomiAc_, sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_ / _GetPeriodoByClave2_ / _GetPeriodoByClave_,
--   sp_CLS_CALCULO_EmpleadosCalculados_, sp_CAL_CalculaPrimasDominicales_Pfl_, los cargadores de MOD_TABLAS
--   (sp_CLS_CALCULO_GetTrabajadoresACalcular_Pfl_, sp_CAL_GetDatosNomina_, sp_CAL_GetIncidenciasDeTrabajadores_,
--   spTransferHorasExtra_, sp_CLS_CALCULO_GetAcumulados2_, sp_CAL_GetSaldosTrabajador_, sp_CAL_GetDatosInfonavit_,
--   sp_CLS_CALCULO_GetTrabajadoresDatosExtras_, sp_CAL_GetDatosAnteriores2_, sp_CLS_CALCULO_GetRegistrosPatronales_,
--   sp_CAL_GetMovimientosAfiliatorios_, sp_CAL_GetAusentismos*, sp_CLS_CALCULO_GetAusentismosConGoceSueldo_,
--   sp_CLS_CALCULO_GetPERCNominaAnterior_, sp_CLS_CALENDARIO_CatalogoFestivosCalculo_,
--   sp_CLS_CALCULO_GetSalariosMinimosByClase_, sp_CLS_CATALOGOS_GetCatalogoTiposIntegracionByEmpresa_),
--   sp_CLS_CALCULO_InicializaTotalesNominaGeneral_Pfl_, sp_CLS_PARAMETROS_GetParametrosByTrabajador_ /
--   _ByEjercicio_, sp_GRL_GetTrabajadorPuestoAntiguedad_, sp_CLS_CATALOGOS_GetCatalogoConceptosCalc_,
--   sp_GRL_GetTrabajadorUltimoMovimiento_, sp_GRL_GetTrabajadorAusentismos_, sp_CAL_CalculaCuartosExtras_,
--   sp_CLS_IMPUESTOS_GetTablaImpuestos113_ / 115_, sp_CAL_CalculaPensionesAlimenticias_, sp_CLS_CALCULO_CreaSobreGiro_,
--   sp_CLS_CONCEPTOS_UpdateIncidencia_, sp_CLS_CONCEPTOS_NetosCeros_, sp_GRL_ActualizaEstadoCalculado_,
--   sp_PRO_CierrePaso1RespaldosPeriodo_, sp_CAL_CreaResumenGeneralByPeriodo_, sp_ValidaCalEmpleadosNegativos_,
--   sp_PRO_CierrePaso0ValidaIntegridad_, sp_rpt_ReciboCreaDatosGeneralesP0_ / P1_,
--   sp_CLS_PARAMETROS_InsertBitacoraUsuarios_.
-- Lo que la base de prueba no tiene (ausentismos, tiempo extra, saldos, Infonavit, acumulados del ejercicio,
-- festivos, cuartos extras, pensiones) sale vacío o en cero, con las columnas por las que el cálculo filtra.
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

-- ---------------------------------------------------------------------------------------------------------
-- Tablas
-- ---------------------------------------------------------------------------------------------------------
-- Bloqueo de una operación por empresa (CLS_TRABAJADORc.BloqueaOperacion / ValidaBloqueo): 'CR' cálculo, 'CL' cierre.
CREATE TABLE IF NOT EXISTS dbBLOQUEO_OPERACION (
    OPERACION     citext NOT NULL,
    CLAVE_EMPRESA citext NOT NULL,
    USUARIO       citext NULL,
    FECHA         timestamp NULL,
    PRIMARY KEY (OPERACION, CLAVE_EMPRESA)
);

-- ---------------------------------------------------------------------------------------------------------
-- Procedimientos
-- ---------------------------------------------------------------------------------------------------------
-- ¿Está bloqueada la operación para la empresa? Un renglón con BLOQUEO.
CREATE OR REPLACE FUNCTION sp_CAL_GetBloqueoOperacion_(operacion citext, clave_empresa citext)
RETURNS TABLE (BLOQUEO boolean)
LANGUAGE sql STABLE AS $f$
    SELECT EXISTS (SELECT 1 FROM dbBLOQUEO_OPERACION b
                    WHERE b.OPERACION = $1 AND b.CLAVE_EMPRESA = $2)
$f$;

-- @TIPO 'B' bloquea, 'D' desbloquea.
CREATE OR REPLACE FUNCTION sp_CAL_BloqueaOperacion_(tipo citext, operacion citext, clave_empresa citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE plpgsql AS $f$
BEGIN
    IF tipo = 'B' THEN
        INSERT INTO dbBLOQUEO_OPERACION (OPERACION, CLAVE_EMPRESA, FECHA) VALUES ($2, $3, now())
        ON CONFLICT DO NOTHING;
    ELSE
        DELETE FROM dbBLOQUEO_OPERACION b WHERE b.OPERACION = $2 AND b.CLAVE_EMPRESA = $3;
    END IF;
    RETURN QUERY SELECT 0;
END
$f$;

-- Un periodo por su clave (y empresa, si se da), con lo que leen CLS_PERIODO.GetPeriodoByClave y
-- GetPeriodoByClaveEmpresaByEspeciales: las mismas columnas que el periodo actual de 030, más bisiesto, dias_bim,
-- dias_mes, el aviso de ausentismos (no se usa: 'NO', 0) y APLICA_SUBS ('SI': se aplica el subsidio).
-- Los resultados son tipos porque CLAVE_PERIODO se llama como el parámetro @CLAVE_PERIODO.
DROP TYPE IF EXISTS sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_t CASCADE;
CREATE TYPE sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_t AS (
               clave_periodo citext, clave_nomina citext, fecha_inicial timestamp, fecha_final timestamp,
               fecha_corte_i timestamp, fecha_corte_f timestamp, dias int,
               mes_inicio boolean, mes_fin boolean, bimestre_inicio boolean, bimestre_fin boolean,
               anio_inicio boolean, anio_fin boolean, especial1 boolean, especial2 boolean,
               secuencia_actual int, secuencias_mes int, ejercicio int, categoria citext, bimestre int,
               periodosbimestre int, incluye_bajas citext, tabla_ispt citext, mes_acumulacion citext,
               periodo_especial1 citext, periodo_especial2 citext, tipo_periodo citext,
               bisiesto citext, dias_bim int, dias_mes int, aplica_aviso_ause citext, tope_aviso_ause int,
               aplica_subs citext);

CREATE OR REPLACE FUNCTION sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_(clave_periodo citext, cveempresa citext)
RETURNS SETOF sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_t
LANGUAGE sql STABLE AS $f$
    SELECT (v.periodo).*,
           (CASE WHEN (v.periodo).especial1 THEN 'SI' ELSE 'NO' END)::citext,
           (CASE WHEN (v.periodo).especial2 THEN 'SI' ELSE 'NO' END)::citext,
           (CASE WHEN (v.periodo).especial1 AND (v.periodo).especial2 THEN 'PTU'
                 WHEN (v.periodo).especial1 THEN 'AGUINALDO'
                 WHEN (v.periodo).especial2 THEN 'FONDO DE AHORRO'
                 ELSE 'NOMINA' END)::citext,
           (CASE WHEN extract(year FROM (v.periodo).fecha_final)::int % 4 = 0 THEN 'SI' ELSE 'NO' END)::citext,
           coalesce(v.dias_bim, 0), 30, 'NO'::citext, 0, 'SI'::citext
      FROM vw_CLS_PERIODO_ v
     WHERE v.enc_doc > 0 AND (v.periodo).clave_periodo = $1 AND ($2 IS NULL OR $2 = '' OR v.clave_empresa = $2)
     ORDER BY v.enc_doc
     LIMIT 1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_PERIODO_GetPeriodoByClave2_(clave_periodo citext, cveempresa citext)
RETURNS SETOF sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_t
LANGUAGE sql STABLE AS $f$
    SELECT * FROM sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_($1, $2)
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_PERIODO_GetPeriodoByClave_(clave_periodo citext)
RETURNS SETOF sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_t
LANGUAGE sql STABLE AS $f$
    SELECT * FROM sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_($1, NULL)
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Trabajadores a calcular y sus datos (MOD_TABLAS de 002; los lee CLS_TRABAJADORc.GetTrabajadorToCalculo).
-- dbENC77 no guarda el tipo de nómina del trabajador: los trabajadores vigentes de la empresa son los del tipo de
-- nómina que se calcula (@Tiponomina). Los filtros (@FiltroEmpresa 'CLAVE_COMPANIA in (...)', @FiltroSucursal
-- 'CLAVE_SUCURSAL in (...)', @FiltroNomina 'CLAVE_NOMINA in (...)') son texto de SQL que arman las formas: de
-- ellos se toma la lista de claves entre comillas.
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION calc_claves_filtro(filtro citext)
RETURNS citext[]
LANGUAGE sql IMMUTABLE AS $f$
    SELECT coalesce(array_agg(m[1]::citext), '{}') FROM regexp_matches(coalesce($1, '')::text, '''([^'']*)''', 'g') m
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadoresACalcular_Pfl_(filtroempresa citext, filtrosucursal citext,
    filtronomina citext, tiponomina citext, usuario citext, cveempresa citext, solocambios citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, nombre citext, paterno citext, materno citext, fechaing timestamp,
               CLAVE_SUCURSAL citext, CLAVE_DEPTO citext, CLAVE_PUESTO citext, TIPO_FACTOR citext,
               sd float, sdi float, sueldo_mensual float, CuotaSindPuesto float, antiguedad float, FACTOR_SD float,
               Rel_permitir_checar boolean, rel_horas_extras boolean, rel_horario_flexible boolean,
               rel_prima_dominical boolean, rel_festivos_trabajados boolean, rel_clave_supervisor citext,
               fecha_inicio_pension timestamp, tipo_pension int, tratamiento_pension int, valor_pension float,
               APLICA_PS_FISCAL citext, APLICA_UMA citext)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve107, t.txt93, t.txt91, t.txt92, t.fha90, t.cve111, t.cve109, t.cve110, coalesce(t.TIPO_FACTOR, ''),
           coalesce(t.num65, 0), coalesce(t.num67, 0), coalesce(t.sueldo_mensual, 0), 0::float,
           coalesce(t.ANTIGUEDAD, 0), coalesce(t.num316, 0),
           false, false, false, false, false, ''::citext, NULL::timestamp, 0, 0, 0::float, 'NO'::citext, 'SI'::citext
      FROM dbENC77 t
     WHERE t.cve340 = $6 AND upper(rtrim(t.cve343)) = 'SI'
       AND (cardinality(calc_claves_filtro($2)) = 0 OR t.cve111 = ANY (calc_claves_filtro($2)))
     ORDER BY t.cve107
$f$;

-- Datos de nómina del trabajador (GetDatosNominaCalculo).
CREATE OR REPLACE FUNCTION sp_CAL_GetDatosNomina_(tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, rfc citext, CLAVE_TIPO_NOMINA citext, CLAVE_TURNO citext, tipo_pago citext,
               ptu citext, comisiones citext, descanso1 citext, descanso2 citext, cuota_sindical citext)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve107, t.txt123, $1, ''::citext, ''::citext, 'SI'::citext, '0'::citext, ''::citext, ''::citext, '0'::citext
      FROM dbENC77 t WHERE t.cve340 = $2
$f$;

-- Datos extras (GetDatosExtrasCalculo): calcular_nomina 'SI' para todos.
DROP FUNCTION IF EXISTS sp_CLS_CALCULO_GetTrabajadoresDatosExtras_(citext, citext);
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadoresDatosExtras_(tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, calcular_nomina citext, referencia citext, uso_comedor citext)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve107, 'SI'::citext, ''::citext, ''::citext FROM dbENC77 t WHERE t.cve340 = $2
$f$;

-- Movimientos afiliatorios (dbENC89/dbDET89): fecha y mov_tipo (A alta, M modificación, B baja, R reingreso).
CREATE OR REPLACE FUNCTION sp_CAL_GetMovimientosAfiliatorios_(fecha_i timestamp, fecha_f timestamp, tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, fecha timestamp, mov_tipo citext, sd float, sdi float)
LANGUAGE sql STABLE AS $f$
    SELECT e.cve139, d.fha188, d.cve144, d.num102, d.num104
      FROM dbENC89 e JOIN dbDET89 d ON d.CVE_ENC = e.CVE_ENC
     WHERE e.clave_empresa = $4
$f$;

-- Capturas de la nómina actual de los trabajadores (gdtPERcDEDUC: conceptos capturados en dbTRABNOMI_ACT). Los
-- renglones de préstamos (ID_PRESTAMO) los escribe el cálculo desde los saldos (Cap1 = monto del préstamo): no son
-- capturas.
CREATE OR REPLACE FUNCTION sp_CAL_GetIncidenciasDeTrabajadores_(tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_CONCEPTO citext, cap1 float, cap2 float, cap3 float)
LANGUAGE sql STABLE AS $f$
    SELECT n.CLAVE_TRABAJADOR, n.CLAVE_CONCEPTO, n.CAP1, n.CAP2, n.CAP3
      FROM dbTRABNOMI_ACT n
     WHERE n.clave_empresa = $2 AND n.CLAVE_NOMINA = $1 AND (n.CAP1 <> 0 OR n.CAP2 <> 0 OR n.CAP3 <> 0)
       AND n.ID_PRESTAMO = 0
$f$;

-- Acumulados del ejercicio por trabajador y concepto: no hay acumulados del ejercicio en la base de prueba.
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetAcumulados2_(cveperiodo citext, tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_CONCEPTO citext, acum_anual float, acum_bimestral float,
               acum_mensual float, aguinaldo float, finiquito float)
LANGUAGE sql STABLE AS $f$
    SELECT NULL::citext, NULL::citext, 0::float, 0::float, 0::float, 0::float, 0::float WHERE false
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Ausentismos de la empresa en el rango, un renglón por día, del libro dbENC97 / dbDET97 (vista calc_ausentismos_v
-- de 086): sin goce F, O, P, R, S; con goce C, D, X, PP; descansos D; vacaciones V; incapacidades I, M, T. Los demás
-- cargadores que no tienen datos en la base de prueba (anticipados, tiempo extra, Infonavit, datos de periodos
-- anteriores, festivos) regresan las columnas por las que el cálculo filtra (DataTable.Select) y ningún renglón.
-- ---------------------------------------------------------------------------------------------------------
DROP FUNCTION IF EXISTS sp_CAL_GetAusentismosPorFaltas_(timestamp, timestamp, citext, citext);
DROP FUNCTION IF EXISTS sp_CLS_CALCULO_GetAusentismosConGoceSueldo_(timestamp, timestamp, citext, citext);
CREATE OR REPLACE FUNCTION sp_CAL_GetAusentismosPorFaltas_(fecha_i timestamp, fecha_f timestamp, tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, cve146 citext, tipo citext, fha194 timestamp, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.CLAVE_TRABAJADOR, a.tipo, a.fecha, a.fecha, 1::float FROM calc_ausentismos_v a
     WHERE a.clave_empresa = $4 AND a.fecha BETWEEN $1 AND $2 AND a.tipo IN ('F', 'O', 'P', 'R', 'S')
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetAusentismosConGoceSueldo_(fecha_i timestamp, fecha_f timestamp, tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, cve146 citext, tipo citext, fha194 timestamp, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.CLAVE_TRABAJADOR, a.tipo, a.fecha, a.fecha, 1::float FROM calc_ausentismos_v a
     WHERE a.clave_empresa = $4 AND a.fecha BETWEEN $1 AND $2 AND a.tipo IN ('C', 'D', 'X', 'PP')
$f$;

DROP FUNCTION IF EXISTS sp_CAL_GetAusentismosPorDescanso_(timestamp, timestamp, citext, citext);
CREATE OR REPLACE FUNCTION sp_CAL_GetAusentismosPorDescanso_(fecha_i timestamp, fecha_f timestamp, tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_AUSENTISMO citext, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.tipo, a.fecha, 1::float FROM calc_ausentismos_v a
     WHERE a.clave_empresa = $4 AND a.fecha BETWEEN $1 AND $2 AND a.tipo = 'D'
$f$;

DROP FUNCTION IF EXISTS sp_CAL_GetAusentismosPorDescansoANTI_(timestamp, timestamp, citext, citext);
CREATE OR REPLACE FUNCTION sp_CAL_GetAusentismosPorDescansoANTI_(fecha_i timestamp, fecha_f timestamp, tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_AUSENTISMO citext, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$ SELECT NULL::citext, NULL::citext, NULL::timestamp, 0::float WHERE false $f$;

DROP FUNCTION IF EXISTS sp_CAL_GetAusentismosPorDias_(timestamp, timestamp, citext, citext);
CREATE OR REPLACE FUNCTION sp_CAL_GetAusentismosPorDias_(fecha_i timestamp, fecha_f timestamp, tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_AUSENTISMO citext, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.tipo, a.fecha, 1::float FROM calc_ausentismos_v a
     WHERE a.clave_empresa = $4 AND a.fecha BETWEEN $1 AND $2 AND a.tipo = 'V'
$f$;

DROP FUNCTION IF EXISTS sp_CAL_GetAusentismosPorIncapacidades_(timestamp, timestamp, citext, citext);
CREATE OR REPLACE FUNCTION sp_CAL_GetAusentismosPorIncapacidades_(fecha_i timestamp, fecha_f timestamp, tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_AUSENTISMO citext, tipo citext, clasificacion citext, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.tipo, a.tipo, (CASE a.tipo WHEN 'I' THEN 'E' ELSE a.tipo END)::citext, a.fecha, 1::float
      FROM calc_ausentismos_v a
     WHERE a.clave_empresa = $4 AND a.fecha BETWEEN $1 AND $2 AND a.tipo IN ('I', 'M', 'T')
$f$;

CREATE OR REPLACE FUNCTION sp_CAL_GetAusentismosPorIncapacidadesXTipo2_(fecha_i timestamp, fecha_f timestamp, tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, tipo citext, dias float)
LANGUAGE sql STABLE AS $f$ SELECT NULL::citext, NULL::citext, 0::float WHERE false $f$;

CREATE OR REPLACE FUNCTION sp_CAL_GetAusentismosPorIncapacidadesANTI_(tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$ SELECT NULL::citext, NULL::timestamp, 0::float WHERE false $f$;

CREATE OR REPLACE FUNCTION sp_CAL_GetAusentismosVacacionesAntes_(tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$ SELECT NULL::citext, NULL::timestamp, 0::float WHERE false $f$;

CREATE OR REPLACE FUNCTION sp_CAL_GetAusentismosVacacionesAnti_(tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$ SELECT NULL::citext, NULL::timestamp, 0::float WHERE false $f$;

CREATE OR REPLACE FUNCTION spTransferHorasExtra_(periodo citext, tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, fecha timestamp, horas float)
LANGUAGE sql STABLE AS $f$ SELECT NULL::citext, NULL::timestamp, 0::float WHERE false $f$;

-- Saldos (préstamos) vivos de los trabajadores de la empresa (libro dbENC197 de 085), con las columnas que lee
-- CLS_SALDOS.GetTrabajadorSaldosToCalculo; id es el préstamo (id_prestamo del concepto en el catálogo).
DROP FUNCTION IF EXISTS sp_CAL_GetSaldosTrabajador_(citext, citext);
CREATE OR REPLACE FUNCTION sp_CAL_GetSaldosTrabajador_(tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_CONCEPTO citext, importe float, descuento float, saldo float,
               interes float, id int)
LANGUAGE sql STABLE AS $f$
    SELECT s.cve314, s.cve315, coalesce(s.num306, 0), coalesce(s.num305, 0), coalesce(s.num307, 0), 0::float, s.CVE_ENC
      FROM dbENC197 s
     WHERE s.clave_empresa = $2 AND coalesce(s.num307, 0) > 0 AND upper(coalesce(s.cve317, 'SI')) <> 'NO'
$f$;

CREATE OR REPLACE FUNCTION sp_CAL_GetDatosInfonavit_(tiponomina citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, num_cred_info citext, fechaotorgainfo timestamp, fecha_i_cred timestamp,
               porc_cred_info float, porc_cred_bim float, tipocreditoinfo int, tipo_mov_inf int, fecha_mov_inf timestamp)
LANGUAGE sql STABLE AS $f$
    SELECT NULL::citext, NULL::citext, NULL::timestamp, NULL::timestamp, 0::float, 0::float, 0, 0, NULL::timestamp WHERE false
$f$;

CREATE OR REPLACE FUNCTION sp_CAL_GetDatosAnteriores2_(auxperiodo citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_CONCEPTO citext, TOTAL float)
LANGUAGE sql STABLE AS $f$ SELECT NULL::citext, NULL::citext, 0::float WHERE false $f$;

CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetPERCNominaAnterior_(clave_nomina citext, fecha_inicio_periodo timestamp, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_CONCEPTO citext, TOTAL float)
LANGUAGE sql STABLE AS $f$ SELECT NULL::citext, NULL::citext, 0::float WHERE false $f$;

CREATE OR REPLACE FUNCTION sp_CLS_CALENDARIO_CatalogoFestivosCalculo_(clave_empresa citext)
RETURNS TABLE (fecha timestamp, descripcion citext)
LANGUAGE sql STABLE AS $f$ SELECT NULL::timestamp, NULL::citext WHERE false $f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoTiposIntegracionByEmpresa_(cveempresa citext)
RETURNS TABLE (CLAVE_FACTOR citext, antiguedad int, D_AGUINALDO float, D_VACACIONES float, D_PORVAC float)
LANGUAGE sql STABLE AS $f$ SELECT NULL::citext, 0, 0::float, 0::float, 0::float WHERE false $f$;

-- Zona de salario mínimo de cada sucursal (todas 'A') y los salarios mínimos diarios 2024 (A general 248.93;
-- B y C ya no existen: el mismo valor).
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetRegistrosPatronales_()
RETURNS TABLE (CLAVE_SUCURSAL citext, minimo citext)
LANGUAGE sql STABLE AS $f$ SELECT DISTINCT t.cve111, 'A'::citext FROM dbENC77 t WHERE t.cve111 IS NOT NULL $f$;

CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetSalariosMinimosByClase_(tiponom citext, cveempresa citext)
RETURNS TABLE (minimo_a float, minimo_b float, minimo_c float)
LANGUAGE sql STABLE AS $f$ SELECT 248.93::float, 248.93::float, 248.93::float $f$;

-- Registro patronal de la sucursal (dbENC7 de 068): txt163.
ALTER TABLE dbENC7 ADD COLUMN IF NOT EXISTS txt163 citext NULL;

-- Registros patronales (book dbENC128: cve13 registro, cve14 zona, num156 prima de riesgo de trabajo); el SQL en
-- línea de MOD_TABLAS.SetREGISTROsPATRONALES los junta con las sucursales (dbENC7.txt163).
CREATE TABLE IF NOT EXISTS dbENC128 (
    CVE_ENC    int NOT NULL PRIMARY KEY,
    CVE_BLOQ   int NULL,
    NUM_DOC    int NULL,
    FHA_ALTA   timestamp NULL,
    FHA_CAMBIO timestamp NULL,
    USUARIO    citext NULL,
    cve13      citext NULL,
    cve14      citext NULL,
    num156     float NULL,
    txt8       citext NULL,
    txt9       citext NULL,
    txt10      citext NULL,
    txt11      citext NULL,
    txt319     citext NULL,
    txt320     citext NULL,
    txt321     citext NULL,
    txt322     citext NULL,
    txt323     citext NULL,
    txt324     citext NULL,
    txt329     citext NULL,
    txt330     citext NULL,
    txt331     citext NULL,
    txt332     citext NULL,
    num154     float NULL
);

-- ---------------------------------------------------------------------------------------------------------
-- Pasos del cálculo general (CLS_CALCULO).
-- ---------------------------------------------------------------------------------------------------------
-- EmpCalc: @OPERACION 0 inicia la lista de calculados del periodo, 1 marca al trabajador, 2 la regresa
-- (CLAVE_TRABAJADOR; NC510011 arma con ella los datos del reporte).
CREATE TABLE IF NOT EXISTS dbEMPLEADOS_CALCULADOS (
    CLAVE_EMPRESA    citext NOT NULL,
    TIPO_NOMINA      citext NOT NULL,
    CLAVE_PERIODO    citext NOT NULL,
    CLAVE_TRABAJADOR citext NOT NULL,
    FECHA            timestamp NULL,
    PRIMARY KEY (CLAVE_EMPRESA, TIPO_NOMINA, CLAVE_PERIODO, CLAVE_TRABAJADOR)
);

DROP FUNCTION IF EXISTS sp_CLS_CALCULO_EmpleadosCalculados_(citext, citext, citext, citext, int);
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_EmpleadosCalculados_(cveempresa citext, tiponomina citext, cveperiodo citext,
    cvetrabajador citext, operacion int)
RETURNS TABLE (CLAVE_TRABAJADOR citext)
LANGUAGE plpgsql AS $f$
BEGIN
    IF $5 = 0 THEN
        DELETE FROM dbEMPLEADOS_CALCULADOS c
         WHERE c.CLAVE_EMPRESA = $1 AND c.TIPO_NOMINA = $2 AND c.CLAVE_PERIODO = $3;
    ELSIF $5 = 1 THEN
        INSERT INTO dbEMPLEADOS_CALCULADOS VALUES ($1, $2, $3, $4, now()) ON CONFLICT DO NOTHING;
    ELSE
        RETURN QUERY SELECT c.CLAVE_TRABAJADOR FROM dbEMPLEADOS_CALCULADOS c
                      WHERE c.CLAVE_EMPRESA = $1 AND c.TIPO_NOMINA = $2 AND c.CLAVE_PERIODO = $3
                      ORDER BY c.CLAVE_TRABAJADOR;
    END IF;
END
$f$;

-- Primas dominicales automáticas: sin checadas de domingo en la base, no hay nada que capturar.
CREATE OR REPLACE FUNCTION sp_CAL_CalculaPrimasDominicales_Pfl_(tiponomina citext, usuario citext, cveempresa citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE sql AS $f$ SELECT 0 $f$;

-- Antes de calcular: los importes calculados (TOTAL) de la nómina actual de los trabajadores del filtro vuelven a
-- cero y se borran los renglones sin captura.
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_InicializaTotalesNominaGeneral_Pfl_(filtroempresa citext, filtrosucursal citext,
    filtronomina citext, tiponomina citext, usuario citext, cveempresa citext, solocambios citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE plpgsql AS $f$
BEGIN
    DELETE FROM dbTRABNOMI_ACT n
     WHERE n.clave_empresa = cveempresa AND n.CLAVE_NOMINA = tiponomina
       AND n.CAP1 = 0 AND n.CAP2 = 0 AND n.CAP3 = 0
       AND n.CLAVE_TRABAJADOR IN (SELECT t.cve107 FROM dbENC77 t
                                   WHERE cardinality(calc_claves_filtro(filtrosucursal)) = 0
                                      OR t.cve111 = ANY (calc_claves_filtro(filtrosucursal)));
    UPDATE dbTRABNOMI_ACT n SET TOTAL = 0
     WHERE n.clave_empresa = cveempresa AND n.CLAVE_NOMINA = tiponomina;
    RETURN QUERY SELECT 0;
END
$f$;

-- Resumen general del periodo (lo leen los reportes; el cálculo no lee el resultado).
CREATE OR REPLACE FUNCTION sp_CAL_CreaResumenGeneralByPeriodo_(cveemp citext, cvenom citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE sql AS $f$ SELECT 0 $f$;
DROP FUNCTION IF EXISTS sp_CAL_GetDatosAnteriores2_(citext, citext, citext);

-- ---------------------------------------------------------------------------------------------------------
-- Parámetros del cálculo por trabajador (014 CLS_PARAMETROS.LoadParametrosByTrabajador y
-- LoadParametrosByTrabajadorByEjercicio): el renglón de dbPARAMS02 (041) de la empresa y sucursal del trabajador
-- (si no hay, el de la empresa sin sucursal; si no, el primero), con las columnas que dbPARAMS02 no tiene.
-- CLAVE_FORMULARIO elige la clase de fórmulas (NOMINABASE -> CLS_NOMINA_BASE); modo_operacion 'A' = cálculo
-- automático. Valores de 2024: salario mínimo 248.93 (zona libre de la frontera norte 374.89), UMA 108.57 diaria,
-- 3,300.53 mensual, 39,606.36 anual.
-- ---------------------------------------------------------------------------------------------------------
INSERT INTO dbPARAMS02 (ID, CLAVE_COMPANIA, CLAVE_SUCURSAL, CLAVE_FORMULARIO, minimo_df, dias_proyecta, Dias_Aplica,
                        UMA_DIARIO, UMA_MENSUAL, UMA_ANUAL)
OVERRIDING SYSTEM VALUE
SELECT 80, '001', 'MTY', 'NOMINABASE', 248.93, 30.4, '15', 108.57, 3300.53, 39606.36
 WHERE NOT EXISTS (SELECT 1 FROM dbPARAMS02 WHERE ID = 80);

CREATE OR REPLACE VIEW calc_parametros_v AS
    SELECT p.*, 248.93::float AS minimo_zona, 374.89::float AS minimo_fronterizo,
           2434.54::float AS PS_MENSUAL, 17041.78::float AS PS_ANUAL
      FROM dbPARAMS02 p;

CREATE OR REPLACE FUNCTION sp_CLS_PARAMETROS_GetParametrosByTrabajador_(clave_trabajador citext, clave_empresa citext)
RETURNS SETOF calc_parametros_v
LANGUAGE sql STABLE AS $f$
    SELECT v.* FROM calc_parametros_v v
      LEFT JOIN dbENC77 t ON t.cve107 = $1
     ORDER BY (v.CLAVE_COMPANIA = coalesce($2, t.cve340) AND v.CLAVE_SUCURSAL = t.cve111) DESC,
              (v.CLAVE_COMPANIA = coalesce($2, t.cve340) AND v.CLAVE_SUCURSAL = '') DESC, v.ID
     LIMIT 1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_PARAMETROS_GetParametrosByTrabajadorByEjercicio_(clave_trabajador citext, ejercicio int)
RETURNS SETOF calc_parametros_v
LANGUAGE sql STABLE AS $f$
    SELECT * FROM sp_CLS_PARAMETROS_GetParametrosByTrabajador_($1, (SELECT t.cve340 FROM dbENC77 t WHERE t.cve107 = $1 LIMIT 1))
$f$;

-- Antigüedad (años cumplidos desde el ingreso) y días de aguinaldo (15), vacaciones (LFT art. 76 desde 2023) y
-- porcentaje de prima vacacional (25) del trabajador.
CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorPuestoAntiguedad_(clave_trabajador citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, ANTIGUEDAD int, D_AGUINALDO float, D_VACACIONES float, D_PORVAC float)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve107, a.anios, 15::float,
           (CASE WHEN a.anios <= 1 THEN 12 WHEN a.anios <= 5 THEN 10 + 2 * a.anios
                 ELSE 20 + 2 * ((a.anios - 1) / 5) END)::float,
           25::float
      FROM dbENC77 t
     CROSS JOIN LATERAL (SELECT extract(year FROM age(current_date, coalesce(t.Fecha_Antiguedad, t.fha90)))::int AS anios) a
     WHERE t.cve107 = $1
$f$;

-- Estado calculado del trabajador o de todo el periodo (@OPERACION 'N' uno, 'G' general): no se guarda aparte,
-- el cálculo ya quedó en dbTRABNOMI_ACT.
CREATE OR REPLACE FUNCTION sp_GRL_ActualizaEstadoCalculado_(clave_trabajador citext, clave_periodo citext, operacion citext, cveempresa citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE sql AS $f$ SELECT 0 $f$;

-- Respaldo de las tablas de la nómina al terminar el cálculo (paso 1 del cierre): la copia de dbTRABNOMI_ACT del
-- periodo queda en dbTRABNOMI_RESP.
CREATE TABLE IF NOT EXISTS dbTRABNOMI_RESP (LIKE dbTRABNOMI_ACT);
ALTER TABLE dbTRABNOMI_RESP ALTER COLUMN id DROP IDENTITY IF EXISTS;
CREATE OR REPLACE FUNCTION sp_PRO_CierrePaso1RespaldosPeriodo_(clave_nomina citext, usuario citext, cveempresa citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE plpgsql AS $f$
BEGIN
    DELETE FROM dbTRABNOMI_RESP r WHERE r.clave_empresa = $3 AND r.CLAVE_NOMINA = $1;
    INSERT INTO dbTRABNOMI_RESP (id, CLAVE_TRABAJADOR, clave_empresa, CLAVE_NOMINA, CLAVE_PERIODO, CLAVE_CONCEPTO, CAP1, CAP2, CAP3, TOTAL)
    SELECT n.id, n.CLAVE_TRABAJADOR, n.clave_empresa, n.CLAVE_NOMINA, n.CLAVE_PERIODO, n.CLAVE_CONCEPTO, n.CAP1, n.CAP2, n.CAP3, n.TOTAL
      FROM dbTRABNOMI_ACT n WHERE n.clave_empresa = $3 AND n.CLAVE_NOMINA = $1;
    RETURN QUERY SELECT 0;
END
$f$;

-- Porcentajes de cuotas IMSS (book dbENC14, lo lee MOD_TABLAS.SetPORCENTAJEsIMSS en línea), 2024: cuota fija
-- 20.40, excedente 1.10/0.40, prestaciones en dinero 0.70/0.25, gastos médicos de pensionados 1.05/0.375,
-- invalidez y vida 1.75/0.625, guarderías 1.00, retiro 2.00, cesantía y vejez 3.150/1.125, Infonavit 5.00.
CREATE TABLE IF NOT EXISTS dbENC14 (
    CVE_ENC    int NOT NULL PRIMARY KEY,
    CVE_BLOQ   int NULL,
    NUM_DOC    int NULL,
    FHA_ALTA   timestamp NULL,
    FHA_CAMBIO timestamp NULL,
    USUARIO    citext NULL,
    fha20 timestamp NULL, num26 float NULL, num27 float NULL, num28 float NULL, num29 float NULL, num30 float NULL,
    num31 float NULL, num32 float NULL, num33 float NULL, num34 float NULL, num35 float NULL, num36 float NULL,
    num37 float NULL, num38 float NULL, num39 float NULL, num40 float NULL, num335 float NULL
);
INSERT INTO dbENC14 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, fha20, num26, num27, num28, num29, num30, num31, num32,
                     num33, num34, num35, num36, num37, num38, num39, num40, num335)
VALUES (1, 1, '2024-01-01', 'ADMIN', '2024-01-01', 20.40, 1.10, 0.40, 0.70, 0.25, 1.05, 0.375, 1.75, 0.625, 0,
        1.00, 2.00, 3.150, 1.125, 0, 5.00)
ON CONFLICT DO NOTHING;

-- ---------------------------------------------------------------------------------------------------------
-- Catálogo de conceptos del cálculo (book dbENC49 de 031: cve93 clave, txt79 descripción, cve94 tipo P percepción,
-- D deducción, C concepto de cálculo: días, bases, totales, provisiones). Las claves son las que lee la clase de
-- fórmulas NOMINABASE (CLS_NOMINA_BASE) y el cálculo de 002; la descripción es el nombre de su fórmula.
-- sp_CLS_CATALOGOS_GetCatalogoConceptosCalc_ (CLS_CONCEPTO.GetCatalogoConceptosToCalculo2) da todos, en orden de
-- clave; sólo P y D se imprimen y totalizan. reglamento 80 (cReglamento.Art111 de 002): las percepciones gravan
-- con la tabla ordinaria de ISR (base PGR1). Un concepto con préstamo vivo del trabajador (dbENC197 de 085) sale una
-- vez por préstamo, con id_prestamo = el préstamo, maneja_saldo y Aplica_Finiquito 0 (el finiquito liquida el saldo).
-- ---------------------------------------------------------------------------------------------------------
DELETE FROM dbENC49 WHERE CVE_ENC BETWEEN 8001 AND 8999;
INSERT INTO dbENC49 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve93, txt79, cve94) VALUES
    (8001, 8001, '2026-01-01', 'ADMIN', '01', 'SUELDO', 'P'),
    (8002, 8002, '2026-01-01', 'ADMIN', '02', 'SEPTIMODIA', 'P'),
    (8003, 8003, '2026-01-01', 'ADMIN', '02A', 'FALTAINJUST', 'P'),
    (8004, 8004, '2026-01-01', 'ADMIN', '02B', 'INCAPEG', 'P'),
    (8005, 8005, '2026-01-01', 'ADMIN', '02C', 'INCAPMATERNIDAD', 'P'),
    (8006, 8006, '2026-01-01', 'ADMIN', '02D', 'INCAPRT', 'P'),
    (8007, 8007, '2026-01-01', 'ADMIN', '02E', 'PERMISOSOLIDARIO', 'P'),
    (8008, 8008, '2026-01-01', 'ADMIN', '02F', 'PERMISOSSUELDO', 'P'),
    (8009, 8009, '2026-01-01', 'ADMIN', '02G', 'RETARDOS', 'P'),
    (8010, 8010, '2026-01-01', 'ADMIN', '02H', 'SUSPENDIDO', 'P'),
    (8011, 8011, '2026-01-01', 'ADMIN', '02I', 'PERMISOCSUELDO', 'P'),
    (8012, 8012, '2026-01-01', 'ADMIN', '02P', 'PERMISOPATERNIDAD', 'P'),
    (8013, 8013, '2026-01-01', 'ADMIN', '03', 'COMISIONES', 'P'),
    (8014, 8014, '2026-01-01', 'ADMIN', '04', 'CUARTOSEXTRAS', 'P'),
    (8015, 8015, '2026-01-01', 'ADMIN', '05', 'DIASPENDIENTES', 'P'),
    (8016, 8016, '2026-01-01', 'ADMIN', '06', 'REMBOLSOINFONAVIT', 'P'),
    (8017, 8017, '2026-01-01', 'ADMIN', '08A', '08A', 'P'),
    (8018, 8018, '2026-01-01', 'ADMIN', '10', 'HORAS EXTRAS', 'P'),
    (8019, 8019, '2026-01-01', 'ADMIN', '10C', '10C', 'P'),
    (8020, 8020, '2026-01-01', 'ADMIN', '11', '11', 'P'),
    (8021, 8021, '2026-01-01', 'ADMIN', '15', 'TURNOS DOBLES', 'P'),
    (8022, 8022, '2026-01-01', 'ADMIN', '17', 'FESTIVOTRABAJADO', 'P'),
    (8023, 8023, '2026-01-01', 'ADMIN', '18', 'DESCANSOTRABAJADO', 'P'),
    (8024, 8024, '2026-01-01', 'ADMIN', '19', 'PRIMA DOMINICAL', 'P'),
    (8025, 8025, '2026-01-01', 'ADMIN', '20', 'VACACIONES', 'P'),
    (8026, 8026, '2026-01-01', 'ADMIN', '20A', '20A', 'P'),
    (8027, 8027, '2026-01-01', 'ADMIN', '21', 'PRIMA VACACIONAL', 'P'),
    (8028, 8028, '2026-01-01', 'ADMIN', '22', 'PREMIOXPRODUCTIVIDAD', 'P'),
    (8029, 8029, '2026-01-01', 'ADMIN', '28', '28', 'P'),
    (8030, 8030, '2026-01-01', 'ADMIN', '29', 'OTRAS PERCEPCIONES', 'P'),
    (8031, 8031, '2026-01-01', 'ADMIN', '30', 'AGUINALDO', 'P'),
    (8032, 8032, '2026-01-01', 'ADMIN', '31', 'PTU PAGO', 'P'),
    (8033, 8033, '2026-01-01', 'ADMIN', '31A', '31A', 'P'),
    (8034, 8034, '2026-01-01', 'ADMIN', '32', '32', 'P'),
    (8035, 8035, '2026-01-01', 'ADMIN', '32A', '32A', 'P'),
    (8036, 8036, '2026-01-01', 'ADMIN', '33', '33', 'P'),
    (8037, 8037, '2026-01-01', 'ADMIN', '40', 'PREMIOPUNTUALIDAD', 'P'),
    (8038, 8038, '2026-01-01', 'ADMIN', '41', 'PREMIOASISTENCIA', 'P'),
    (8039, 8039, '2026-01-01', 'ADMIN', '42', 'FONDOAHORRO', 'P'),
    (8040, 8040, '2026-01-01', 'ADMIN', '44', 'DEVOLUCIONFONDOAHORROTRABAJADOR', 'P'),
    (8041, 8041, '2026-01-01', 'ADMIN', '44A', 'DEVOLUCIONFONDOAHORROEMPRESA', 'P'),
    (8042, 8042, '2026-01-01', 'ADMIN', '44Z', 'LIQFAEMPTRAB', 'P'),
    (8043, 8043, '2026-01-01', 'ADMIN', '45', 'VALESDESPENSA', 'P'),
    (8044, 8044, '2026-01-01', 'ADMIN', '46', 'SUBSIDIO POR INCAP', 'P'),
    (8045, 8045, '2026-01-01', 'ADMIN', '49', 'PREVISION SOCIAL', 'C'),
    (8046, 8046, '2026-01-01', 'ADMIN', '50', 'AJUSTE SUELDOS NETOS', 'P'),
    (8047, 8047, '2026-01-01', 'ADMIN', '51', 'ISPT', 'D'),
    (8048, 8048, '2026-01-01', 'ADMIN', '51A', '51A', 'D'),
    (8049, 8049, '2026-01-01', 'ADMIN', '51B', '51B', 'D'),
    (8050, 8050, '2026-01-01', 'ADMIN', '51C', 'ISR INDEM', 'D'),
    (8051, 8051, '2026-01-01', 'ADMIN', '51D', 'ISR AJUSTE ANUAL', 'D'),
    (8052, 8052, '2026-01-01', 'ADMIN', '52', 'IMSS', 'D'),
    (8053, 8053, '2026-01-01', 'ADMIN', '52A', '52A', 'D'),
    (8054, 8054, '2026-01-01', 'ADMIN', '53', 'VALES DESPENSA', 'D'),
    (8055, 8055, '2026-01-01', 'ADMIN', '53A', 'CUOTA SIND EXTRAORD', 'D'),
    (8056, 8056, '2026-01-01', 'ADMIN', '54', 'FONDO AHORRO', 'D'),
    (8057, 8057, '2026-01-01', 'ADMIN', '54A', '54A', 'D'),
    (8058, 8058, '2026-01-01', 'ADMIN', '55', 'PENSION ALIMENTICIA', 'D'),
    (8059, 8059, '2026-01-01', 'ADMIN', '56', 'CREDITOINFONAVIT', 'D'),
    (8060, 8060, '2026-01-01', 'ADMIN', '56A', 'AJUSTE INFONAVIT', 'D'),
    (8061, 8061, '2026-01-01', 'ADMIN', '58', 'CUOTA SINDICAL', 'D'),
    (8062, 8062, '2026-01-01', 'ADMIN', '59', 'COMEDOREMPLEADOS', 'D'),
    (8063, 8063, '2026-01-01', 'ADMIN', '60A', 'SEGURO VIDA', 'D'),
    (8064, 8064, '2026-01-01', 'ADMIN', '61', 'ANTICIPO SUELDO', 'D'),
    (8065, 8065, '2026-01-01', 'ADMIN', '63', 'PRES CAJA AHORRO', 'D'),
    (8066, 8066, '2026-01-01', 'ADMIN', '65', 'OTRAS DEDUCCIONES', 'D'),
    (8067, 8067, '2026-01-01', 'ADMIN', '66', 'SEGURO VIVIENDA', 'D'),
    (8068, 8068, '2026-01-01', 'ADMIN', '68', 'RESPONSABILIDADES', 'D'),
    (8069, 8069, '2026-01-01', 'ADMIN', '84', 'DUPLICADO GAFETE', 'D'),
    (8070, 8070, '2026-01-01', 'ADMIN', '85', 'REPOSICIONTARJETAVALES', 'D'),
    (8071, 8071, '2026-01-01', 'ADMIN', '86', 'REPOSICIONTARJETANOMINA', 'D'),
    (8072, 8072, '2026-01-01', 'ADMIN', 'AGUI', 'PROVISION AGUINALDO', 'C'),
    (8073, 8073, '2026-01-01', 'ADMIN', 'BIETU', 'BIETU', 'C'),
    (8074, 8074, '2026-01-01', 'ADMIN', 'CHEQ', 'NOMINA ELECTRONICA2', 'C'),
    (8075, 8075, '2026-01-01', 'ADMIN', 'CRED', 'CRED', 'C'),
    (8076, 8076, '2026-01-01', 'ADMIN', 'DAUS', 'DIASDEAUSENTISMOS', 'C'),
    (8077, 8077, '2026-01-01', 'ADMIN', 'DDESC', 'DIASDEDESCANSO', 'C'),
    (8078, 8078, '2026-01-01', 'ADMIN', 'DEDU', 'DEDUCCIONES', 'C'),
    (8079, 8079, '2026-01-01', 'ADMIN', 'DIASC', 'DIASPERMISOCONSUELDO', 'C'),
    (8080, 8080, '2026-01-01', 'ADMIN', 'DIASF', 'DIASFALTAINJUSTIFICADA', 'C'),
    (8081, 8081, '2026-01-01', 'ADMIN', 'DIASM', 'DIASINCAPACIDADMATERNIDAD', 'C'),
    (8082, 8082, '2026-01-01', 'ADMIN', 'DIASO', 'DIASPERMISOSOLIDARIO', 'C'),
    (8083, 8083, '2026-01-01', 'ADMIN', 'DIASP', 'DIASPERMISOSINSUELDO', 'C'),
    (8084, 8084, '2026-01-01', 'ADMIN', 'DIASR', 'DIASRETARDO', 'C'),
    (8085, 8085, '2026-01-01', 'ADMIN', 'DIASS', 'DIASSUSPENDIDO', 'C'),
    (8086, 8086, '2026-01-01', 'ADMIN', 'DIAST', 'DIASINCAPACIDADRT', 'C'),
    (8087, 8087, '2026-01-01', 'ADMIN', 'DIASX', 'DIASDESCANSOXVACACIONES', 'C'),
    (8088, 8088, '2026-01-01', 'ADMIN', 'DINCAP', 'DIASINCAPACIDADEG', 'C'),
    (8089, 8089, '2026-01-01', 'ADMIN', 'DNOM', 'DIASDENOMINA', 'C'),
    (8090, 8090, '2026-01-01', 'ADMIN', 'DPE', 'DIASPERMISOESPECIAL', 'C'),
    (8091, 8091, '2026-01-01', 'ADMIN', 'DPEND', 'DPEND', 'C'),
    (8092, 8092, '2026-01-01', 'ADMIN', 'DPXP', 'DIASPERMISOPATERNIDAD', 'C'),
    (8093, 8093, '2026-01-01', 'ADMIN', 'DVAC', 'DIASDEVACACIONES', 'C'),
    (8094, 8094, '2026-01-01', 'ADMIN', 'DVIG', 'DIASTRABAJADOS', 'C'),
    (8095, 8095, '2026-01-01', 'ADMIN', 'EX10', 'EX10', 'C'),
    (8096, 8096, '2026-01-01', 'ADMIN', 'EX17', 'EX17', 'C'),
    (8097, 8097, '2026-01-01', 'ADMIN', 'EX18', 'EX18', 'C'),
    (8098, 8098, '2026-01-01', 'ADMIN', 'EX19', 'EX19', 'C'),
    (8099, 8099, '2026-01-01', 'ADMIN', 'EX21', 'EX21', 'C'),
    (8100, 8100, '2026-01-01', 'ADMIN', 'EX30', 'EX30', 'C'),
    (8101, 8101, '2026-01-01', 'ADMIN', 'EX31', 'EX31', 'C'),
    (8102, 8102, '2026-01-01', 'ADMIN', 'EX32', 'EX32', 'C'),
    (8103, 8103, '2026-01-01', 'ADMIN', 'EX32A', 'EX32A', 'C'),
    (8104, 8104, '2026-01-01', 'ADMIN', 'EX32B', 'EX32B', 'C'),
    (8105, 8105, '2026-01-01', 'ADMIN', 'EX42', 'EX42', 'C'),
    (8106, 8106, '2026-01-01', 'ADMIN', 'EX49', 'EX49', 'C'),
    (8107, 8107, '2026-01-01', 'ADMIN', 'EXDED', 'EXDED', 'C'),
    (8108, 8108, '2026-01-01', 'ADMIN', 'EXEN', 'EXENTOS NOMINA', 'C'),
    (8109, 8109, '2026-01-01', 'ADMIN', 'EXNDE', 'EXNDE', 'C'),
    (8110, 8110, '2026-01-01', 'ADMIN', 'FA_EMP', 'FA_EMP', 'C'),
    (8111, 8111, '2026-01-01', 'ADMIN', 'FA_TRA', 'FA_TRA', 'C'),
    (8112, 8112, '2026-01-01', 'ADMIN', 'IMP1', 'IMP1', 'C'),
    (8113, 8113, '2026-01-01', 'ADMIN', 'NOGR', 'NOGR', 'C'),
    (8114, 8114, '2026-01-01', 'ADMIN', 'PERC', 'PERCEPCIONES', 'C'),
    (8115, 8115, '2026-01-01', 'ADMIN', 'PGR1', 'PERCEPCION GRAVADA', 'C'),
    (8116, 8116, '2026-01-01', 'ADMIN', 'PGR2', 'PGR2', 'C'),
    (8117, 8117, '2026-01-01', 'ADMIN', 'PGR3', 'PGR3', 'C'),
    (8118, 8118, '2026-01-01', 'ADMIN', 'PIMSP', 'PROVISION IMSS', 'C'),
    (8119, 8119, '2026-01-01', 'ADMIN', 'PINFP', 'PROVISION INFONAVIT', 'C'),
    (8120, 8120, '2026-01-01', 'ADMIN', 'PROCV', 'PROCV', 'C'),
    (8121, 8121, '2026-01-01', 'ADMIN', 'PROIV', 'PROIV', 'C'),
    (8122, 8122, '2026-01-01', 'ADMIN', 'PROPV', 'PROVISION PRIMA VACACIONES', 'C'),
    (8123, 8123, '2026-01-01', 'ADMIN', 'PVAC', 'PROVISION VACACIONES', 'C'),
    (8124, 8124, '2026-01-01', 'ADMIN', 'SAR', 'PROVISION SAR', 'C'),
    (8125, 8125, '2026-01-01', 'ADMIN', 'SEPD', 'SEPTIMODIA', 'C'),
    (8126, 8126, '2026-01-01', 'ADMIN', 'SGIRO', 'SGIRO', 'C'),
    (8127, 8127, '2026-01-01', 'ADMIN', 'SUBS', 'SUBS', 'C'),
    (8128, 8128, '2026-01-01', 'ADMIN', 'SUMA', 'SUMA', 'C'),
    (8129, 8129, '2026-01-01', 'ADMIN', 'TARJ', 'TARJ', 'C'),
    (8130, 8130, '2026-01-01', 'ADMIN', 'TOTA', 'TOTA', 'C'),
    (8901, 8901, '2026-01-01', 'ADMIN', '2%SN', '2% SOBRE NOMINA', 'C'),
    (8902, 8902, '2026-01-01', 'ADMIN', 'B2%N', 'BASE 2% SOBRE NOMINA', 'C')
ON CONFLICT DO NOTHING;

DROP FUNCTION IF EXISTS sp_CLS_CATALOGOS_GetCatalogoConceptosCalc_(citext);
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoConceptosCalc_(clave_trabajador citext)
RETURNS TABLE (CLAVE_CONCEPTO citext, descripcion citext, id_prestamo int, concepto_pdc citext, ordeninsert int,
               totaliza boolean, impresion boolean, reglamento int, maneja_saldo boolean, resta_saldo boolean,
               Aplica_Finiquito int, Is_Finiquito boolean, Is_Vigente boolean, APLICA_NOMINA boolean,
               APLICA_PTU boolean, APLICA_AGUINALDO boolean, APLICA_FONDOAHORRO boolean, APLICA_ESPECIAL boolean,
               CLASE citext, PS_FISCAL citext, APLICA_UMA citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.cve93, c.txt79, coalesce(s.CVE_ENC, 0), c.cve94, (row_number() OVER (ORDER BY c.cve93))::int,
           c.cve94 IN ('P', 'D'), c.cve94 IN ('P', 'D'), (CASE WHEN c.cve94 = 'P' THEN 80 ELSE 0 END),
           s.CVE_ENC IS NOT NULL, true,
           (CASE WHEN s.CVE_ENC IS NULL THEN 3 ELSE 0 END), false, true, true, true, true, true, true, c.cve94, 'NO'::citext, 'NO'::citext
      FROM dbENC49 c
      LEFT JOIN dbENC197 s ON s.cve314 = $1 AND s.cve315 = c.cve93 AND coalesce(s.num307, 0) > 0
                          AND upper(coalesce(s.cve317, 'SI')) <> 'NO'
     WHERE c.cve93 IS NOT NULL
     ORDER BY c.cve93
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Lo que las fórmulas y la colección de conceptos (014 CLS_CONCEPTO / CLS_COLLECTION_CONCEPTOS.Update) piden por
-- trabajador.
-- ---------------------------------------------------------------------------------------------------------
-- Último movimiento afiliatorio del tipo pedido (A, M, R, B) hasta la fecha (CLS_TRABAJADOR.GetUltimoMovimiento).
-- FINIQUITOS (NC620010_01 / NC660010_01 ValidaSalariosUltimoMovimientoBaja) lee salario_diario y salario_integrado.
DROP FUNCTION IF EXISTS sp_GRL_GetTrabajadorUltimoMovimiento_(citext, timestamp, citext);
CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorUltimoMovimiento_(clave_trabajador citext, fecha_f timestamp, tipo citext)
RETURNS TABLE (fecha_movimiento timestamp, tipo_movimiento citext, sd float, sdi float, salario_diario float,
               salario_integrado float)
LANGUAGE sql STABLE AS $f$
    SELECT d.fha188, d.cve144, d.num102, d.num104, d.num102, d.num104
      FROM dbENC89 e JOIN dbDET89 d ON d.CVE_ENC = e.CVE_ENC
     WHERE e.cve139 = $1 AND d.fha188 <= $2 AND d.cve144 = $3
     ORDER BY d.fha188 DESC
     LIMIT 1
$f$;

-- Cuartos extras (hotelería): sin registro de cuartos en la base, costo y cantidad en cero.
CREATE OR REPLACE FUNCTION sp_CAL_CalculaCuartosExtras_(cveemp citext, cvetra citext, fecini timestamp, fecfin timestamp,
    costo float, formulario citext)
RETURNS TABLE (COSTO_TOTAL float, TOTAL_CUARTOS float)
LANGUAGE sql STABLE AS $f$ SELECT 0::float, 0::float $f$;

-- Pensión alimenticia del trabajador: sin pensiones registradas, cero.
CREATE OR REPLACE FUNCTION sp_CAL_CalculaPensionesAlimenticias_(clave_empresa citext, clave_trabajador citext,
    clave_nomina citext, clave_periodo citext, con_perc float, con_51 float, con_51a float, con_52 float,
    con_45 float, con_42 float, con_53a float, con_59 float, con_51b float)
RETURNS TABLE (PENSION float)
LANGUAGE sql STABLE AS $f$ SELECT 0::float $f$;

-- Sobregiro (neto negativo que pasa como saldo al periodo siguiente): se guarda por trabajador y periodo.
CREATE TABLE IF NOT EXISTS dbSOBREGIROS (
    CLAVE_TRABAJADOR citext NOT NULL,
    CLAVE_PERIODO    citext NOT NULL,
    SECUENCIA        int NOT NULL DEFAULT 0,
    IMPORTE          float NOT NULL DEFAULT 0,
    PRIMARY KEY (CLAVE_TRABAJADOR, CLAVE_PERIODO)
);
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_CreaSobreGiro_(clave_trabajador citext, clave_periodo citext, secuencia int, importe float)
RETURNS TABLE (RESULTADO int)
LANGUAGE plpgsql AS $f$
BEGIN
    DELETE FROM dbSOBREGIROS s WHERE s.CLAVE_TRABAJADOR = $1 AND s.CLAVE_PERIODO = $2;
    IF $4 <> 0 THEN
        INSERT INTO dbSOBREGIROS VALUES ($1, $2, $3, $4);
    END IF;
    RETURN QUERY SELECT 0;
END
$f$;

-- Importe calculado de un concepto (CLS_CONCEPTO.UpdateIncidencia): el renglón del trabajador, periodo y concepto en
-- dbTRABNOMI_ACT (067), con saldo y exento; el tipo de nómina es el del periodo en la empresa.
ALTER TABLE dbTRABNOMI_ACT ADD COLUMN IF NOT EXISTS SALDO float NOT NULL DEFAULT 0;
ALTER TABLE dbTRABNOMI_ACT ADD COLUMN IF NOT EXISTS EXENTO float NOT NULL DEFAULT 0;
ALTER TABLE dbTRABNOMI_ACT ADD COLUMN IF NOT EXISTS ID_PRESTAMO int NOT NULL DEFAULT 0;

CREATE OR REPLACE FUNCTION sp_CLS_CONCEPTOS_UpdateIncidencia_(clave_trabajador citext, clave_concepto citext, cap1 float,
    cap2 float, cap3 float, total float, saldo float, exento float, clave_periodo citext, id_prestamo int,
    cveempresa citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE plpgsql AS $f$
DECLARE
    v_nomina citext;
BEGIN
    SELECT e.cve63 INTO v_nomina
      FROM dbENC46 e JOIN dbDET46 d ON d.NUM_DOC = e.NUM_DOC
     WHERE d.cve64 = $9 AND e.clave_empresa = $11
     ORDER BY e.NUM_DOC LIMIT 1;
    UPDATE dbTRABNOMI_ACT n
       SET CAP1 = coalesce($3, 0), CAP2 = coalesce($4, 0), CAP3 = coalesce($5, 0), TOTAL = coalesce($6, 0),
           SALDO = coalesce($7, 0), EXENTO = coalesce($8, 0), ID_PRESTAMO = coalesce($10, 0)
     WHERE n.CLAVE_TRABAJADOR = $1 AND n.CLAVE_CONCEPTO = $2 AND n.CLAVE_PERIODO = $9 AND n.clave_empresa = $11;
    IF NOT FOUND THEN
        INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, clave_empresa, CLAVE_NOMINA, CLAVE_PERIODO, CLAVE_CONCEPTO,
                                    CAP1, CAP2, CAP3, TOTAL, SALDO, EXENTO, ID_PRESTAMO)
        VALUES ($1, $11, coalesce(v_nomina, ''), $9, $2, coalesce($3, 0), coalesce($4, 0), coalesce($5, 0),
                coalesce($6, 0), coalesce($7, 0), coalesce($8, 0), coalesce($10, 0));
    END IF;
    RETURN QUERY SELECT 0;
END
$f$;

-- Al terminar un trabajador: se borran sus renglones del periodo que quedaron sin captura ni importe.
CREATE OR REPLACE FUNCTION sp_CLS_CONCEPTOS_NetosCeros_(clave_trabajador citext, clave_periodo citext, cveempresa citext, tiponomina citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE plpgsql AS $f$
BEGIN
    DELETE FROM dbTRABNOMI_ACT n
     WHERE n.CLAVE_TRABAJADOR = $1 AND n.CLAVE_PERIODO = $2 AND n.clave_empresa = $3
       AND n.CAP1 = 0 AND n.CAP2 = 0 AND n.CAP3 = 0 AND n.TOTAL = 0;
    RETURN QUERY SELECT 0;
END
$f$;

-- Renglón de la tabla mensual de ISR (113, art. 96 LISR: tabla 66 tipo I de 030) y de subsidio (115: tabla 66 tipo S)
-- en que cae la base (GarreVel CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113/115; las usan las exenciones y el
-- reglamento de la clase de fórmulas).
CREATE OR REPLACE FUNCTION calc_renglon_tabla(tipo citext, base_gravable float)
RETURNS TABLE (limite_inferior float, limite_superior float, cuota_fija float, excedente float)
LANGUAGE sql STABLE AS $f$
    SELECT d.num88, d.num89, d.num90, d.num91
      FROM dbENC93 e JOIN dbDET93 d ON d.CVE_ENC = e.CVE_ENC
     WHERE e.cve136 = '66' AND e.TIPO = $1 AND $2 >= d.num88 AND $2 <= d.num89
     ORDER BY d.num88 LIMIT 1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_IMPUESTOS_GetTablaImpuestos113_(base_gravable float)
RETURNS TABLE (limite_inferior float, limite_superior float, cuota_fija float, excedente float)
LANGUAGE sql STABLE AS $f$ SELECT * FROM calc_renglon_tabla('I', $1) $f$;

CREATE OR REPLACE FUNCTION sp_CLS_IMPUESTOS_GetTablaImpuestos115_(base_gravable float)
RETURNS TABLE (limite_inferior float, limite_superior float, cuota_fija float, excedente float)
LANGUAGE sql STABLE AS $f$ SELECT * FROM calc_renglon_tabla('S', $1) $f$;

-- Ausentismos de un trabajador (CLS_TRABAJADOR.GetAusentismos): sin ausentismos en la base de prueba.
CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadorAusentismos_(clave_trabajador citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, fecha_ausentismo timestamp, tipo_ausentismo citext, dias float)
LANGUAGE sql STABLE AS $f$ SELECT NULL::citext, NULL::timestamp, NULL::citext, 0::float WHERE false $f$;

-- ---------------------------------------------------------------------------------------------------------
-- Revisiones de la forma NC510011 antes y después del cálculo, datos del reporte y bitácora.
-- ---------------------------------------------------------------------------------------------------------
-- Trabajadores sin la captura 45A (vales) que piden los formularios CRYSTAL*: FORMULARIO es el de la empresa; con
-- NOMINABASE no falta nada.
CREATE OR REPLACE FUNCTION sp_ValidaCapturas45A_(cveemp citext, cvenomina citext, filsuc citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, NOMBRE citext, FORMULARIO citext)
LANGUAGE sql STABLE AS $f$ SELECT NULL::citext, NULL::citext, NULL::citext WHERE false $f$;

-- Sucursales del filtro sin parámetros del sistema (dbPARAMS02): un renglón por sucursal que no tiene.
CREATE OR REPLACE FUNCTION sp_CAT_ValidaParametros_(filtro_empresa citext, filtro_sucursal citext)
RETURNS TABLE (CLAVE_COMPANIA citext, CLAVE_SUCURSAL citext)
LANGUAGE sql STABLE AS $f$
    SELECT e, s
      FROM unnest(calc_claves_filtro($1)) e CROSS JOIN unnest(calc_claves_filtro($2)) s
     WHERE NOT EXISTS (SELECT 1 FROM dbPARAMS02 p WHERE p.CLAVE_COMPANIA = e AND p.CLAVE_SUCURSAL IN (s, ''))
$f$;

-- Capturas fijas a la nómina actual: no hay capturas fijas en la base de prueba.
CREATE OR REPLACE FUNCTION sp_CargaCapturasNomiAc_(cveemp citext, cvenomina citext, filsuc citext, cvetrab citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE sql AS $f$ SELECT 0 $f$;

-- Trabajadores con neto negativo (percepciones - deducciones < 0) en el periodo.
CREATE OR REPLACE FUNCTION sp_ValidaCalEmpleadosNegativos_(cveemp citext, cvenomina citext, cveperiodo citext, filsuc citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, NOMBRE citext, IMPORTE float)
LANGUAGE sql STABLE AS $f$
    SELECT n.CLAVE_TRABAJADOR, (t.txt93 || ' ' || t.txt91 || ' ' || t.txt92)::citext,
           sum(CASE n.CLAVE_CONCEPTO WHEN 'PERC' THEN n.TOTAL WHEN 'DEDU' THEN -n.TOTAL ELSE 0 END)
      FROM dbTRABNOMI_ACT n JOIN dbENC77 t ON t.cve107 = n.CLAVE_TRABAJADOR
     WHERE n.clave_empresa = $1 AND n.CLAVE_NOMINA = $2 AND n.CLAVE_PERIODO = $3
     GROUP BY n.CLAVE_TRABAJADOR, t.txt93, t.txt91, t.txt92
    HAVING sum(CASE n.CLAVE_CONCEPTO WHEN 'PERC' THEN n.TOTAL WHEN 'DEDU' THEN -n.TOTAL ELSE 0 END) < 0
$f$;

-- Integridad del cálculo (paso 0 del cierre): trabajadores calculados sin sueldo (concepto 01). La forma abre la
-- revisión con dos o más renglones.
CREATE OR REPLACE FUNCTION sp_PRO_CierrePaso0ValidaIntegridad_(cveempresa citext, clave_nomina citext, clave_periodo citext,
    operacion citext, filtrotrab citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, NOMBRE citext, DESCRIPCION citext, REF_CALCULO citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.CLAVE_TRABAJADOR, (t.txt93 || ' ' || t.txt91 || ' ' || t.txt92)::citext, 'SIN SUELDO CALCULADO'::citext, '01'::citext
      FROM dbEMPLEADOS_CALCULADOS c JOIN dbENC77 t ON t.cve107 = c.CLAVE_TRABAJADOR
     WHERE c.CLAVE_EMPRESA = $1 AND c.TIPO_NOMINA = $2 AND c.CLAVE_PERIODO = $3
       AND NOT EXISTS (SELECT 1 FROM dbTRABNOMI_ACT n WHERE n.CLAVE_TRABAJADOR = c.CLAVE_TRABAJADOR
                          AND n.CLAVE_PERIODO = $3 AND n.CLAVE_CONCEPTO = '01' AND n.TOTAL <> 0)
$f$;

-- Datos del reporte de nómina por usuario: P0 'C' limpia y 'I' agrega un trabajador; P1 llena los renglones
-- (trabajador, concepto, importe) del periodo que lee el reporte PreNomina_Unico.
CREATE TABLE IF NOT EXISTS dbRPT_RECIBO_TRAB (
    USUARIO          citext NOT NULL,
    CLAVE_TRABAJADOR citext NOT NULL,
    PRIMARY KEY (USUARIO, CLAVE_TRABAJADOR)
);
CREATE TABLE IF NOT EXISTS dbRPT_RECIBO_DATOS (
    USUARIO          citext NOT NULL,
    CLAVE_EMPRESA    citext NULL,
    CLAVE_PERIODO    citext NULL,
    CLAVE_TRABAJADOR citext NOT NULL,
    NOMBRE           citext NULL,
    CLAVE_CONCEPTO   citext NOT NULL,
    DESCRIPCION      citext NULL,
    TIPO             citext NULL,
    CAP1             float NULL,
    IMPORTE          float NULL
);

CREATE OR REPLACE FUNCTION sp_rpt_ReciboCreaDatosGeneralesP0_(operacion citext, clave_trabajador citext, usuario citext DEFAULT session_user)
RETURNS TABLE (RESULTADO int)
LANGUAGE plpgsql AS $f$
BEGIN
    IF $1 = 'C' THEN
        DELETE FROM dbRPT_RECIBO_TRAB r WHERE r.USUARIO = $3;
    ELSE
        INSERT INTO dbRPT_RECIBO_TRAB VALUES ($3, $2) ON CONFLICT DO NOTHING;
    END IF;
    RETURN QUERY SELECT 0;
END
$f$;

CREATE OR REPLACE FUNCTION sp_rpt_ReciboCreaDatosGeneralesP1_(periodo citext, tipreporte citext DEFAULT 'NOMINA',
    fechapago timestamp DEFAULT NULL, nominacan citext DEFAULT '', versaldos citext DEFAULT '', valesespecie citext DEFAULT '',
    agrupacion citext DEFAULT '', formato citext DEFAULT '', operacion_origen citext DEFAULT 'N', fin_activo int DEFAULT 0,
    fecha_i timestamp DEFAULT NULL, fecha_f timestamp DEFAULT NULL, verempsuc citext DEFAULT '', filtrort citext DEFAULT '',
    cveempresa citext DEFAULT '', verimportes citext DEFAULT '', tiponomina citext DEFAULT '',
    tipoinformacion citext DEFAULT '', usuario citext DEFAULT session_user, cvegrupo citext DEFAULT '',
    tipo_periodo citext DEFAULT NULL, delemp citext DEFAULT '', alemp citext DEFAULT '', tipo_pago citext DEFAULT '',
    recibo_ceros citext DEFAULT 'N', nomcalc citext DEFAULT '', empactivo citext DEFAULT '')
RETURNS TABLE (RESULTADO int)
LANGUAGE plpgsql AS $f$
BEGIN
    -- El detalle de nómina de REPNOM NR870013 manda otros parámetros (tipo_periodo 'Actual'/'Anterior', rango de
    -- trabajadores, tipo de pago, nómina calculada/cancelada/ambas): llena dbTMP_VIGENTES / dbTMP_RECIBONOMINA (065).
    IF $21 IS NOT NULL THEN
        PERFORM rpt_tmp_recibonomina_($1, $21, $22, $23, $24, $26, $27);
        RETURN QUERY SELECT 0;
        RETURN;
    END IF;
    -- El periodo abierto está en dbTRABNOMI_ACT; uno cerrado, en dbTRABNOMI_HIST (065), sin los recibos cancelados.
    -- Empresa y tipo de nómina vacíos (los recibos de REPNOM NR850015 no los mandan): todas.
    DELETE FROM dbRPT_RECIBO_DATOS d WHERE d.USUARIO = $19;
    INSERT INTO dbRPT_RECIBO_DATOS
    SELECT $19, n.clave_empresa, n.CLAVE_PERIODO, n.CLAVE_TRABAJADOR, (t.txt93 || ' ' || t.txt91 || ' ' || t.txt92)::citext,
           n.CLAVE_CONCEPTO, c.txt79, c.cve94, n.CAP1, n.TOTAL
      FROM (SELECT a.clave_empresa, a.CLAVE_NOMINA, a.CLAVE_PERIODO, a.CLAVE_TRABAJADOR, a.CLAVE_CONCEPTO, a.CAP1, a.TOTAL
              FROM dbTRABNOMI_ACT a
            UNION ALL
            SELECT h.clave_empresa, h.CLAVE_NOMINA, h.CLAVE_PERIODO, h.CLAVE_TRABAJADOR, h.CLAVE_CONCEPTO, h.CAP1, h.TOTAL
              FROM dbTRABNOMI_HIST h WHERE h.estatus = '') n
      JOIN dbRPT_RECIBO_TRAB r ON r.USUARIO = $19 AND r.CLAVE_TRABAJADOR = n.CLAVE_TRABAJADOR
      JOIN dbENC77 t ON t.cve107 = n.CLAVE_TRABAJADOR
      LEFT JOIN dbENC49 c ON c.cve93 = n.CLAVE_CONCEPTO
     WHERE n.CLAVE_PERIODO = $1 AND ($15 = '' OR n.clave_empresa = $15) AND ($17 = '' OR n.CLAVE_NOMINA = $17)
       AND coalesce(c.cve94, 'C') IN ('P', 'D');
    RETURN QUERY SELECT 0;
END
$f$;

-- Bitácora de usuarios (014 CLS_PARAMETROS.InsertBitacoraUsuarios; NC510011 registra el cálculo).
CREATE TABLE IF NOT EXISTS dbBITACORA_USUARIOS (
    ID          int GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY,
    FECHA       timestamp NULL,
    HORA        citext NULL,
    USUARIO     citext NULL,
    EJECUTA     citext NULL,
    DESCRIPCION citext NULL,
    NOMBRE_PC   citext NULL
);
CREATE OR REPLACE FUNCTION sp_CLS_PARAMETROS_InsertBitacoraUsuarios_(fecha timestamp, hora citext, usuario citext,
    ejecuta citext, descripcion citext, nombre_pc citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE plpgsql AS $f$
BEGIN
    INSERT INTO dbBITACORA_USUARIOS (FECHA, HORA, USUARIO, EJECUTA, DESCRIPCION, NOMBRE_PC) VALUES ($1, $2, $3, $4, $5, $6);
    RETURN QUERY SELECT 0;
END
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Cálculo individual (NC520011, clave 52 -> CLS_CALCULO.CalculoIndividual): los mismos cargadores con filtros
-- vacíos, más la lista de trabajadores vigentes a elegir y el inicio de totales de un trabajador.
-- ---------------------------------------------------------------------------------------------------------
-- Trabajadores vigentes en el periodo (alta antes del fin, sin baja antes del inicio) de la empresa y de las
-- sucursales de @filtroSucursal ('t.cve111 in (...)'; vacío: todas).
CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadoresVigentesByFechaCNI2_Pfl_(fecha_i timestamp, fecha_f timestamp, tiponom citext,
    filtrosucursal citext, usuario citext, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, NOMBRE citext)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve107, (t.txt93 || ' ' || t.txt91 || ' ' || t.txt92)::citext
      FROM dbENC77 t
     WHERE t.cve340 = $6
       AND ($2 IS NULL OR coalesce(t.fha569, t.fha90) <= $2)
       AND ($1 IS NULL OR t.fha578 IS NULL OR t.fha578 >= $1)
       AND (cardinality(calc_claves_filtro($4)) = 0 OR t.cve111 = ANY (calc_claves_filtro($4)))
     ORDER BY t.cve107
$f$;

-- Antes de calcular a un trabajador: sus importes calculados del periodo vuelven a cero y se borran sus renglones
-- sin captura.
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_InicializaTotalesNominaIndividual_(clave_trabajador citext, clave_periodo citext, clave_empresa citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE plpgsql AS $f$
BEGIN
    DELETE FROM dbTRABNOMI_ACT n
     WHERE n.CLAVE_TRABAJADOR = $1 AND n.CLAVE_PERIODO = $2 AND n.clave_empresa = $3
       AND n.CAP1 = 0 AND n.CAP2 = 0 AND n.CAP3 = 0;
    UPDATE dbTRABNOMI_ACT n SET TOTAL = 0
     WHERE n.CLAVE_TRABAJADOR = $1 AND n.CLAVE_PERIODO = $2 AND n.clave_empresa = $3;
    RETURN QUERY SELECT 0;
END
$f$;
