-- Los procedimientos que llama la biblioteca de fórmulas (002: CLS_CALCULO, MOD_TABLAS, MOD_FUNCIONES,
-- CLS_TRABAJADORc, CLS_FINIQUITO y las clases de cliente) y su parte de 014 (CLS_CONCEPTO):
-- los cargadores por trabajador del cálculo individual y del finiquito
-- (MOD_TABLAS.Set*Individual / *ByTrabajador), los de PTU, acumulados, salarios mínimos, sobregiro, primas
-- dominicales, remanente, fondo de ahorro especial, días del periodo anterior, concepto de otro periodo, vigencia
-- afiliatoria, restauración de acumulados y la bandera de proceso en cierre. Los procedimientos de finiquitos
-- (sp_CLS_FINIQUITO_*, sp_FIN_*, sp_CargaCapturasFiniquitos_, ...) están en los archivos de finiquitos.
-- Ausentismos: el libro dbENC97 / dbDET97 (085); la vista calc_ausentismos_v da un renglón por día con la letra
-- del tipo (cve147: F falta, O, P, R, S sin goce; C, D, X, PP con goce; I, M, T incapacidad; V vacaciones), que
-- es lo que filtran las fórmulas (tipo, fha194 / FECHA, un renglón = un día). Saldos (préstamos): dbENC197 (085).
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

-- ---------------------------------------------------------------------------------------------------------
-- Ausentismos, un renglón por día
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE VIEW calc_ausentismos_v AS
    SELECT e.cve146 AS CLAVE_TRABAJADOR, e.clave_empresa, upper(trim(d.cve147))::citext AS tipo,
           g.dia::timestamp AS fecha, coalesce(d.anticipadas, 'NO')::citext AS anticipadas, d.periodo
      FROM dbENC97 e
      JOIN dbDET97 d ON d.CVE_ENC = e.CVE_ENC
     CROSS JOIN LATERAL generate_series(d.fha194,
                                        coalesce(d.fha326, d.fha194 + (greatest(coalesce(d.num106, 1), 1) - 1) * interval '1 day'),
                                        interval '1 day') AS g(dia);

-- ---------------------------------------------------------------------------------------------------------
-- Cálculo individual (MOD_TABLAS.SetTablasCalculoIndividual) y finiquito (SetTablasCalculoFiniquito): lo mismo
-- que los cargadores del cálculo general de 080, para un trabajador.
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadorACalcular_(clave_trabajador citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, nombre citext, paterno citext, materno citext, fechaing timestamp,
               CLAVE_SUCURSAL citext, CLAVE_DEPTO citext, CLAVE_PUESTO citext, TIPO_FACTOR citext,
               sd float, sdi float, sueldo_mensual float, CuotaSindPuesto float, antiguedad float, FACTOR_SD float,
               Rel_permitir_checar boolean, rel_horas_extras boolean, rel_horario_flexible boolean,
               rel_prima_dominical boolean, rel_festivos_trabajados boolean, rel_clave_supervisor citext,
               fecha_inicio_pension timestamp, tipo_pension int, tratamiento_pension int, valor_pension float,
               APLICA_PS_FISCAL citext, APLICA_UMA citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.* FROM dbENC77 t,
           LATERAL sp_CLS_CALCULO_GetTrabajadoresACalcular_Pfl_('', '', '', '', '', t.cve340, 'NO') c
     WHERE t.cve107 = $1 AND c.CLAVE_TRABAJADOR = $1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadoresDatosExtrasByTrabajador_(clave_trabajador citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, calcular_nomina citext, referencia citext, uso_comedor citext)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve107, 'SI'::citext, ''::citext, ''::citext FROM dbENC77 t WHERE t.cve107 = $1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadorMovimientos_(clave_trabajador citext, fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (CLAVE_TRABAJADOR citext, fecha timestamp, mov_tipo citext, sd float, sdi float)
LANGUAGE sql STABLE AS $f$
    SELECT e.cve139, d.fha188, d.cve144, d.num102, d.num104
      FROM dbENC89 e JOIN dbDET89 d ON d.CVE_ENC = e.CVE_ENC
     WHERE e.cve139 = $1
$f$;

-- Sin goce (gdtFALTAS / gdtFALTAsREINGRESO): cve146, tipo, fha194 como en sp_CAL_GetAusentismosPorFaltas_.
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadorAusentismos_(clave_trabajador citext, fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (CLAVE_TRABAJADOR citext, cve146 citext, tipo citext, fha194 timestamp, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.CLAVE_TRABAJADOR, a.tipo, a.fecha, a.fecha, 1::float
      FROM calc_ausentismos_v a
     WHERE a.CLAVE_TRABAJADOR = $1 AND a.fecha BETWEEN $2 AND $3 AND a.tipo IN ('F', 'O', 'P', 'R', 'S')
$f$;

-- Con goce de sueldo (gdtAUSENTISMOSc).
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadorAusentismosConSueldo_(clave_trabajador citext, fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (CLAVE_TRABAJADOR citext, cve146 citext, tipo citext, fha194 timestamp, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.CLAVE_TRABAJADOR, a.tipo, a.fecha, a.fecha, 1::float
      FROM calc_ausentismos_v a
     WHERE a.CLAVE_TRABAJADOR = $1 AND a.fecha BETWEEN $2 AND $3 AND a.tipo IN ('C', 'D', 'X', 'PP')
$f$;

-- Incapacidades (gdtINCAPACIDADES / gdtINCAPACIDADEsFIN): las fórmulas filtran por FECHA y por tipo I, M, T o por
-- clasificacion E (enfermedad general), M, T.
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadorIncapacidades_(clave_trabajador citext, fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_AUSENTISMO citext, tipo citext, clasificacion citext, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.tipo, a.tipo, (CASE a.tipo WHEN 'I' THEN 'E' ELSE a.tipo END)::citext, a.fecha, 1::float
      FROM calc_ausentismos_v a
     WHERE a.CLAVE_TRABAJADOR = $1 AND a.fecha BETWEEN $2 AND $3 AND a.tipo IN ('I', 'M', 'T')
$f$;

-- Vacaciones (gdtVACACIONES: CLAVE_AUSENTISMO = 'V').
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadorVacaciones_(clave_trabajador citext, fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_AUSENTISMO citext, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.tipo, a.fecha, 1::float
      FROM calc_ausentismos_v a
     WHERE a.CLAVE_TRABAJADOR = $1 AND a.fecha BETWEEN $2 AND $3 AND a.tipo = 'V'
$f$;

-- Descansos (gdtDESCANSOS).
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadorDescansos_(clave_trabajador citext, fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_AUSENTISMO citext, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.tipo, a.fecha, 1::float
      FROM calc_ausentismos_v a
     WHERE a.CLAVE_TRABAJADOR = $1 AND a.fecha BETWEEN $2 AND $3 AND a.tipo = 'D'
$f$;

-- Descansos pagados por anticipado (anticipadas = 'SI') dentro del corte.
CREATE OR REPLACE FUNCTION sp_CAL_GetAusentismosPorDescansoANTIByTrabajador_(fecha_i timestamp, fecha_f timestamp,
    tiponomina citext, cveempresa citext, cvetrab citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_AUSENTISMO citext, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.tipo, a.fecha, 1::float
      FROM calc_ausentismos_v a
     WHERE a.CLAVE_TRABAJADOR = $5 AND a.clave_empresa = $4 AND a.fecha BETWEEN $1 AND $2
       AND a.tipo = 'D' AND a.anticipadas = 'SI'
$f$;

-- Días de incapacidad por tipo (dbINCAPACIDADESxTIPO).
CREATE OR REPLACE FUNCTION sp_CAL_GetAusentismosPorIncapacidadesXTipo2ByTrabajador_(fecha_i timestamp, fecha_f timestamp,
    tiponomina citext, cveempresa citext, cvetrab citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, tipo citext, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.tipo, count(*)::float
      FROM calc_ausentismos_v a
     WHERE a.CLAVE_TRABAJADOR = $5 AND a.clave_empresa = $4 AND a.fecha BETWEEN $1 AND $2 AND a.tipo IN ('I', 'M', 'T')
     GROUP BY a.CLAVE_TRABAJADOR, a.tipo
$f$;

-- Vacaciones anticipadas: las que se pagan por adelantado (anticipadas = 'SI'); "antes": las de ésas que ya se
-- pagaron en un periodo anterior (periodo anotado).
CREATE OR REPLACE FUNCTION sp_CAL_GetAusentismosVacacionesAntiByTrabajador_(tiponomina citext, cveempresa citext, cvetrab citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.fecha, 1::float
      FROM calc_ausentismos_v a
     WHERE a.CLAVE_TRABAJADOR = $3 AND a.clave_empresa = $2 AND a.tipo = 'V' AND a.anticipadas = 'SI'
$f$;

CREATE OR REPLACE FUNCTION sp_CAL_GetAusentismosVacacionesAntesByTrabajador_(tiponomina citext, cveempresa citext, cvetrab citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, fecha timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.fecha, 1::float
      FROM calc_ausentismos_v a
     WHERE a.CLAVE_TRABAJADOR = $3 AND a.clave_empresa = $2 AND a.tipo = 'V' AND a.anticipadas = 'SI'
       AND coalesce(a.periodo, '') <> ''
$f$;

-- Saldos (préstamos) vivos del trabajador, con las columnas que lee CLS_SALDOS.GetTrabajadorSaldosToCalculo.
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadorSaldos_(clave_trabajador citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_CONCEPTO citext, importe float, descuento float, saldo float,
               interes float, id int)
LANGUAGE sql STABLE AS $f$
    SELECT s.cve314, s.cve315, coalesce(s.num306, 0), coalesce(s.num305, 0), coalesce(s.num307, 0), 0::float, s.CVE_ENC
      FROM dbENC197 s
     WHERE s.cve314 = $1 AND coalesce(s.num307, 0) > 0 AND upper(coalesce(s.cve317, 'SI')) <> 'NO'
$f$;

CREATE OR REPLACE FUNCTION spTransferHorasExtraByTrabajador_(periodo citext, tiponomina citext, cveempresa citext, cvetrab citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, fecha timestamp, horas float)
LANGUAGE sql STABLE AS $f$
    SELECT h.CLAVE_TRABAJADOR, h.fecha, h.horas FROM spTransferHorasExtra_($1, $2, $3) h WHERE h.CLAVE_TRABAJADOR = $4
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Acumulados (gdtACUMULADOS, gdtDATOsANTERIORES, gdtPERcNOMINaANTERIOR) de las tablas de acumulados de 031
-- (dbTrabAcum_A / _B / _M) y de la nómina respaldada (dbTRABNOMI_RESP de 080).
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetAcumuladosByTrabajador_(clave_trabajador citext, fecha_inicio_periodo timestamp)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_CONCEPTO citext, acum_anual float, acum_bimestral float,
               acum_mensual float, aguinaldo float, finiquito float)
LANGUAGE sql STABLE AS $f$
    SELECT a.CLAVE_TRABAJADOR, a.CLAVE_CONCEPTO, a.Anual,
           coalesce((SELECT (ARRAY[b.Bimestre_1, b.Bimestre_2, b.Bimestre_3, b.Bimestre_4, b.Bimestre_5, b.Bimestre_6])
                             [(extract(month FROM $2)::int + 1) / 2]
                       FROM dbTrabAcum_B b
                      WHERE b.CLAVE_TRABAJADOR = a.CLAVE_TRABAJADOR AND b.clave_empresa = a.clave_empresa
                        AND b.ANIO = a.ANIO AND b.CLAVE_CONCEPTO = a.CLAVE_CONCEPTO LIMIT 1), 0),
           coalesce((SELECT (ARRAY[m.Enero, m.Febrero, m.Marzo, m.Abril, m.Mayo, m.Junio, m.Julio, m.Agosto,
                                   m.Septiembre, m.Octubre, m.Noviembre, m.Diciembre])[extract(month FROM $2)::int]
                       FROM dbTrabAcum_M m
                      WHERE m.CLAVE_TRABAJADOR = a.CLAVE_TRABAJADOR AND m.clave_empresa = a.clave_empresa
                        AND m.anio = a.ANIO AND m.CLAVE_CONCEPTO = a.CLAVE_CONCEPTO LIMIT 1), 0),
           a.Aguinaldo, a.Finiquito
      FROM dbTrabAcum_A a
     WHERE a.ANIO = extract(year FROM $2)::int AND ($1 IS NULL OR a.CLAVE_TRABAJADOR = $1)
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetAcumulados_(fecha_inicio_periodo timestamp)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_CONCEPTO citext, acum_anual float, acum_bimestral float,
               acum_mensual float, aguinaldo float, finiquito float)
LANGUAGE sql STABLE AS $f$ SELECT * FROM sp_CLS_CALCULO_GetAcumuladosByTrabajador_(NULL, $1) $f$;

-- Lo acumulado en el mes (@mes en letras, el anterior al del periodo) del año, por concepto.
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadorDatosAnteriores_(clave_trabajador citext, mes citext, anio int)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_CONCEPTO citext, TOTAL float)
LANGUAGE sql STABLE AS $f$
    SELECT m.CLAVE_TRABAJADOR, m.CLAVE_CONCEPTO,
           (to_jsonb(m) ->> lower(trim($2)))::float
      FROM dbTrabAcum_M m
     WHERE m.CLAVE_TRABAJADOR = $1 AND m.anio = $3
$f$;

-- Percepciones de la nómina anterior: los importes del último periodo respaldado del tipo de nómina que terminó
-- antes del inicio del periodo que se calcula.
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetPERCNominaAnteriorByTrabajador_(clave_trabajador citext, clave_nomina citext,
    fecha_inicio_periodo timestamp, cveempresa citext DEFAULT NULL)
RETURNS TABLE (CLAVE_TRABAJADOR citext, CLAVE_CONCEPTO citext, TOTAL float)
LANGUAGE sql STABLE AS $f$
    SELECT r.CLAVE_TRABAJADOR, r.CLAVE_CONCEPTO, r.TOTAL
      FROM dbTRABNOMI_RESP r
     WHERE r.CLAVE_TRABAJADOR = $1 AND r.CLAVE_NOMINA = $2 AND ($4 IS NULL OR r.clave_empresa = $4)
       AND r.CLAVE_PERIODO = (SELECT d.cve64 FROM dbENC46 e JOIN dbDET46 d ON d.CVE_ENC = e.CVE_ENC
                               WHERE e.cve63 = $2 AND ($4 IS NULL OR e.clave_empresa = $4) AND d.fha65 < $3
                               ORDER BY d.fha65 DESC LIMIT 1)
$f$;

-- Importe de un concepto del trabajador en otro periodo (el actual o uno respaldado).
CREATE OR REPLACE FUNCTION sp_CAL_GetConceptoOtroPeriodo_(cveempresa citext, cvetrab citext, cveperiodo citext, cvecon citext)
RETURNS TABLE (VALOR float)
LANGUAGE sql STABLE AS $f$
    SELECT sum(x.TOTAL)::float FROM (
        SELECT n.TOTAL FROM dbTRABNOMI_ACT n
         WHERE n.clave_empresa = $1 AND n.CLAVE_TRABAJADOR = $2 AND n.CLAVE_PERIODO = $3 AND n.CLAVE_CONCEPTO = $4
        UNION ALL
        SELECT r.TOTAL FROM dbTRABNOMI_RESP r
         WHERE r.clave_empresa = $1 AND r.CLAVE_TRABAJADOR = $2 AND r.CLAVE_PERIODO = $3 AND r.CLAVE_CONCEPTO = $4
           AND NOT EXISTS (SELECT 1 FROM dbTRABNOMI_ACT n WHERE n.id = r.id)) x
    HAVING count(*) > 0
$f$;

-- Días de nómina (DNOM) del trabajador en el periodo anterior (@CVEPERIODO ya es la clave anterior).
CREATE OR REPLACE FUNCTION sp_CLS_PERIODO_GetDiasPeriodoAnterior_(cvetrabajador citext, tiponomina citext, cveperiodo int, ejercicio int)
RETURNS TABLE (dias float)
LANGUAGE sql STABLE AS $f$
    SELECT x.TOTAL FROM (
        SELECT n.TOTAL, 0 AS orden FROM dbTRABNOMI_ACT n
         WHERE n.CLAVE_TRABAJADOR = $1 AND n.CLAVE_NOMINA = $2 AND n.CLAVE_PERIODO = $3::text AND n.CLAVE_CONCEPTO = 'DNOM'
        UNION ALL
        SELECT r.TOTAL, 1 FROM dbTRABNOMI_RESP r
         WHERE r.CLAVE_TRABAJADOR = $1 AND r.CLAVE_NOMINA = $2 AND r.CLAVE_PERIODO = $3::text AND r.CLAVE_CONCEPTO = 'DNOM') x
     ORDER BY x.orden LIMIT 1
$f$;

-- Fondo de ahorro acumulado en el año: aportación del trabajador (54), de la empresa (54A) y la suma.
CREATE OR REPLACE FUNCTION sp_GetFAEspecial_(clave_trabajador citext, clave_nomina citext)
RETURNS TABLE (FA_TRA float, FA_EMP float, SUMA float)
LANGUAGE sql STABLE AS $f$
    SELECT x.tra, x.emp, x.tra + x.emp
      FROM (SELECT coalesce(sum(a.Anual) FILTER (WHERE a.CLAVE_CONCEPTO = '54'), 0)::float AS tra,
                   coalesce(sum(a.Anual) FILTER (WHERE a.CLAVE_CONCEPTO = '54A'), 0)::float AS emp
              FROM dbTrabAcum_A a
             WHERE a.CLAVE_TRABAJADOR = $1
               AND a.ANIO = (SELECT max(b.ANIO) FROM dbTrabAcum_A b WHERE b.CLAVE_TRABAJADOR = $1)) x
$f$;

-- Salarios mínimos a una fecha: los de la zona (080: 2024, los mismos en las tres zonas).
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetSalariosMinimos_(fecha timestamp)
RETURNS TABLE (minimo_a float, minimo_b float, minimo_c float)
LANGUAGE sql STABLE AS $f$ SELECT * FROM sp_CLS_CALCULO_GetSalariosMinimosByClase_(NULL, NULL) $f$;

-- Importe del sobregiro que guardó sp_CLS_CALCULO_CreaSobreGiro_ (080) para el trabajador y periodo.
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetSobreGiro_(clave_trabajador citext, secuencia int, clave_periodo citext)
RETURNS TABLE (IMPORTE float)
LANGUAGE sql STABLE AS $f$
    SELECT coalesce(sum(s.IMPORTE), 0)::float FROM dbSOBREGIROS s
     WHERE s.CLAVE_TRABAJADOR = $1 AND s.CLAVE_PERIODO = $3 AND ($2 IS NULL OR s.SECUENCIA = $2)
$f$;

-- Vigencia afiliatoria del finiquito: días entre cada alta o reingreso y su baja (o @fecha_f), dentro de
-- [@fecha_i, @fecha_f]; el primer renglón con días es el que toma CLS_FINIQUITO.
CREATE OR REPLACE FUNCTION sp_CAL_GetMovimientosVigentesAfil_(clave_trabajador citext, clave_empresa citext,
    fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (CLAVE_TRABAJADOR citext, fecha_alta timestamp, fecha_baja timestamp, dias float)
LANGUAGE sql STABLE AS $f$
    SELECT $1, greatest(m.alta, $3), least(coalesce(m.baja, $4), $4),
           sum((least(coalesce(m.baja, $4), $4)::date - greatest(m.alta, $3)::date + 1)) OVER ()::float
      FROM (SELECT d.fha188 AS alta,
                   (SELECT min(b.fha188) FROM dbENC89 eb JOIN dbDET89 b ON b.CVE_ENC = eb.CVE_ENC
                     WHERE eb.cve139 = $1 AND b.cve144 = 'B' AND b.fha188 >= d.fha188) AS baja
              FROM dbENC89 e JOIN dbDET89 d ON d.CVE_ENC = e.CVE_ENC
             WHERE e.cve139 = $1 AND ($2 IS NULL OR e.clave_empresa = $2) AND d.cve144 IN ('A', 'R')) m
     WHERE greatest(m.alta, $3) <= least(coalesce(m.baja, $4), $4)
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- PTU (CLS_CALCULO.CalculoPTU): trabajadores activos de todas las empresas; "capturado": los que traen el concepto 31
-- (PTU) capturado en la nómina actual.
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadoresACalcularPTU_()
RETURNS TABLE (CLAVE_TRABAJADOR citext, nombre citext, paterno citext, materno citext, fechaing timestamp,
               CLAVE_SUCURSAL citext, CLAVE_DEPTO citext, CLAVE_PUESTO citext, TIPO_FACTOR citext,
               sd float, sdi float, sueldo_mensual float, CuotaSindPuesto float, antiguedad float, FACTOR_SD float,
               Rel_permitir_checar boolean, rel_horas_extras boolean, rel_horario_flexible boolean,
               rel_prima_dominical boolean, rel_festivos_trabajados boolean, rel_clave_supervisor citext,
               fecha_inicio_pension timestamp, tipo_pension int, tratamiento_pension int, valor_pension float,
               APLICA_PS_FISCAL citext, APLICA_UMA citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.* FROM (SELECT DISTINCT t.cve340 FROM dbENC77 t WHERE t.cve340 IS NOT NULL) e,
           LATERAL sp_CLS_CALCULO_GetTrabajadoresACalcular_Pfl_('', '', '', '', '', e.cve340, 'NO') c
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_GetTrabajadoresACalcularPTUCapturado_()
RETURNS TABLE (CLAVE_TRABAJADOR citext, nombre citext, paterno citext, materno citext, fechaing timestamp,
               CLAVE_SUCURSAL citext, CLAVE_DEPTO citext, CLAVE_PUESTO citext, TIPO_FACTOR citext,
               sd float, sdi float, sueldo_mensual float, CuotaSindPuesto float, antiguedad float, FACTOR_SD float,
               Rel_permitir_checar boolean, rel_horas_extras boolean, rel_horario_flexible boolean,
               rel_prima_dominical boolean, rel_festivos_trabajados boolean, rel_clave_supervisor citext,
               fecha_inicio_pension timestamp, tipo_pension int, tratamiento_pension int, valor_pension float,
               APLICA_PS_FISCAL citext, APLICA_UMA citext)
LANGUAGE sql STABLE AS $f$
    SELECT p.* FROM sp_CLS_CALCULO_GetTrabajadoresACalcularPTU_() p
     WHERE EXISTS (SELECT 1 FROM dbTRABNOMI_ACT n WHERE n.CLAVE_TRABAJADOR = p.CLAVE_TRABAJADOR
                      AND n.CLAVE_CONCEPTO = '31' AND (n.CAP1 <> 0 OR n.CAP2 <> 0 OR n.CAP3 <> 0))
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Primas dominicales: como sp_CAL_CalculaPrimasDominicales_Pfl_ de 080, sin checadas de domingo en la base no
-- hay nada que capturar; el número de domingos es el Cap1 (y Cap2) capturado del concepto 19 en la nómina actual,
-- que regresa sp_CAL_Get_No_Prima_.
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CAL_CalculaPrimasDominicales_(fecha_i timestamp DEFAULT NULL, fecha_f timestamp DEFAULT NULL,
    tiponomina citext DEFAULT NULL)
RETURNS TABLE (RESULTADO int)
LANGUAGE sql AS $f$ SELECT 0 $f$;

CREATE OR REPLACE FUNCTION sp_CAL_CalculaPrimasDominicalesIndividual_(clave_trab citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE sql AS $f$ SELECT 0 $f$;

CREATE OR REPLACE FUNCTION sp_CLS_CALCULO_InicializaPrimaDominicalNominaGeneral_()
RETURNS TABLE (RESULTADO int)
LANGUAGE sql AS $f$ SELECT 0 $f$;

CREATE OR REPLACE FUNCTION sp_CAL_Get_No_Prima_(clave_trabajador citext)
RETURNS TABLE (cap1 float, cap2 float)
LANGUAGE sql STABLE AS $f$
    SELECT n.CAP1, n.CAP2 FROM dbTRABNOMI_ACT n
     WHERE n.CLAVE_TRABAJADOR = $1 AND n.CLAVE_CONCEPTO = '19'
     ORDER BY n.CLAVE_PERIODO DESC LIMIT 1
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Remanente (sobresueldo) por trabajador: @OPERACION 'A' le suma @IMPORTE; cualquier otra (p. ej. 'T') lo
-- consulta. Regresa REMANENTE.
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbREMANENTES_EXTRAS (
    CLAVE_EMPRESA    citext NOT NULL,
    CLAVE_TRABAJADOR citext NOT NULL,
    REMANENTE        float NOT NULL DEFAULT 0,
    FECHA            timestamp NULL,
    PRIMARY KEY (CLAVE_EMPRESA, CLAVE_TRABAJADOR)
);

CREATE OR REPLACE FUNCTION sp_CAL_AfectaRemanenteExtras_(cveemp citext, cvetra citext, importe float, operacion citext)
RETURNS TABLE (REMANENTE float)
LANGUAGE plpgsql AS $f$
BEGIN
    IF upper(trim($4)) = 'A' THEN
        INSERT INTO dbREMANENTES_EXTRAS AS r VALUES ($1, $2, coalesce($3, 0), now())
        ON CONFLICT (CLAVE_EMPRESA, CLAVE_TRABAJADOR)
        DO UPDATE SET REMANENTE = r.REMANENTE + coalesce($3, 0), FECHA = now();
    END IF;
    RETURN QUERY SELECT r.REMANENTE FROM dbREMANENTES_EXTRAS r WHERE r.CLAVE_EMPRESA = $1 AND r.CLAVE_TRABAJADOR = $2;
END
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Incidencias (capturas) de un concepto: alta en la nómina actual de la empresa del trabajador (su primer tipo de
-- nómina y el periodo actual de éste); baja por id de dbTRABNOMI_ACT.
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CLS_CONCEPTOS_InsertIncidencia_(clave_trabajador citext, clave_concepto citext, cap1 float,
    cap2 float, cap3 float, total float, exento float, capturado boolean, usuario citext)
RETURNS TABLE (ID int)
LANGUAGE sql AS $f$
    INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, clave_empresa, CLAVE_NOMINA, CLAVE_PERIODO, CLAVE_CONCEPTO,
                                CAP1, CAP2, CAP3, TOTAL, EXENTO)
    SELECT $1, t.cve340, e.cve63, e.txt61, $2, coalesce($3, 0), coalesce($4, 0), coalesce($5, 0), coalesce($6, 0),
           coalesce($7, 0)
      FROM dbENC77 t
      JOIN LATERAL (SELECT n.cve63, n.txt61 FROM dbENC46 n WHERE n.clave_empresa = t.cve340 ORDER BY n.NUM_DOC LIMIT 1) e ON true
     WHERE t.cve107 = $1
    RETURNING id
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CONCEPTOS_DeleteIncidencia_(id_incidencia float, usuario citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE sql AS $f$
    WITH b AS (DELETE FROM dbTRABNOMI_ACT n WHERE n.id = $1::int RETURNING 1) SELECT count(*)::int FROM b
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Restaura los acumulados respaldados (sp_CAL_RespaldaAcumulados_ de 083) del periodo: los renglones de los años
-- respaldados vuelven a dbTrabAcum_A / _B / _M como estaban.
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CAL_RestauraAcumulados_(p_periodo citext)
RETURNS TABLE (registros int)
LANGUAGE plpgsql AS $f$
DECLARE
    v_fecha timestamp;
    v_n int;
BEGIN
    -- El último respaldo del periodo: los renglones guardados en el mismo instante que el más reciente.
    SELECT r.FHA_RESP INTO v_fecha FROM dbTrabAcum_RESP r WHERE r.PERIODO_RESP = $1 ORDER BY r.id DESC LIMIT 1;
    IF v_fecha IS NULL THEN
        RETURN QUERY SELECT 0;
        RETURN;
    END IF;
    DELETE FROM dbTrabAcum_A a WHERE a.ANIO IN (SELECT r.ANIO FROM dbTrabAcum_RESP r
                                                 WHERE r.PERIODO_RESP = $1 AND r.FHA_RESP = v_fecha AND r.TABLA = 'dbTrabAcum_A');
    DELETE FROM dbTrabAcum_B b WHERE b.ANIO IN (SELECT r.ANIO FROM dbTrabAcum_RESP r
                                                 WHERE r.PERIODO_RESP = $1 AND r.FHA_RESP = v_fecha AND r.TABLA = 'dbTrabAcum_B');
    DELETE FROM dbTrabAcum_M m WHERE m.anio IN (SELECT r.ANIO FROM dbTrabAcum_RESP r
                                                 WHERE r.PERIODO_RESP = $1 AND r.FHA_RESP = v_fecha AND r.TABLA = 'dbTrabAcum_M');
    INSERT INTO dbTrabAcum_A SELECT (jsonb_populate_record(NULL::dbTrabAcum_A, r.RENGLON)).* FROM dbTrabAcum_RESP r
     WHERE r.PERIODO_RESP = $1 AND r.FHA_RESP = v_fecha AND r.TABLA = 'dbTrabAcum_A';
    INSERT INTO dbTrabAcum_B SELECT (jsonb_populate_record(NULL::dbTrabAcum_B, r.RENGLON)).* FROM dbTrabAcum_RESP r
     WHERE r.PERIODO_RESP = $1 AND r.FHA_RESP = v_fecha AND r.TABLA = 'dbTrabAcum_B';
    INSERT INTO dbTrabAcum_M SELECT (jsonb_populate_record(NULL::dbTrabAcum_M, r.RENGLON)).* FROM dbTrabAcum_RESP r
     WHERE r.PERIODO_RESP = $1 AND r.FHA_RESP = v_fecha AND r.TABLA = 'dbTrabAcum_M';
    SELECT count(*) INTO v_n FROM dbTrabAcum_RESP r WHERE r.PERIODO_RESP = $1 AND r.FHA_RESP = v_fecha;
    RETURN QUERY SELECT v_n;
END
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Bandera de proceso en cierre / cálculo (MOD_FUNCIONES.SetProcesoEnCalculo_ / GetProcesoEnCalculo_).
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbPROCESO_CIERRE (
    ID     int NOT NULL PRIMARY KEY DEFAULT 1,
    ESTADO boolean NOT NULL DEFAULT false,
    FECHA  timestamp NULL
);

CREATE OR REPLACE FUNCTION spSetProcesoEnCierre_(estado boolean)
RETURNS TABLE (RESULTADO int)
LANGUAGE sql AS $f$
    INSERT INTO dbPROCESO_CIERRE AS p VALUES (1, coalesce($1, false), now())
    ON CONFLICT (ID) DO UPDATE SET ESTADO = coalesce($1, false), FECHA = now();
    SELECT 0
$f$;

CREATE OR REPLACE FUNCTION spGetProcesoEnCierre_()
RETURNS TABLE (ESTADO boolean)
LANGUAGE sql STABLE AS $f$
    SELECT coalesce((SELECT p.ESTADO FROM dbPROCESO_CIERRE p WHERE p.ID = 1), false)
$f$;
