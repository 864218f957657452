-- Lo que piden a la base del sistema (esquema espirit) AGUINALDO (022, clave 10: NA100010 -> NA200010 -> NA210010) y
-- PTU (036, clave 10) por sus clases CLS_AGUINALDO y CLS_PTU.
--
-- Aguinaldo (art. 87 LFT: los días de aguinaldo del tipo de integración en proporción a los días trabajados del año):
--   dbAGUINALDO_CALC   el último cálculo por empresa, tipo de nómina y ejercicio (lo que muestra NA200010)
--   sp_CLS_AGUINALDO_CalculoAguinaldo_(@CLAVES_AUSENTISMO, @CLAVE_INCAPACIDADES, @T_T_KARDEX, @T_T_AGUINALDO, @TIPONOMINA,
--       @SUCURSALES, @CVEEMPRESA, @EJERCICIO, @APLICACORTE): los filtros son texto de SQL que arma NA100010
--       (" AND (t.cve111 IN ('MTY'))", " AND (cve329 IN ('CONFIANZA'))", " AND (D.cve147 IN ('F'))"...): de cada uno se
--       toma la lista de claves entre comillas (calc_claves_filtro de 080). Por trabajador vigente: desde su ingreso o el
--       1 de enero hasta el 31 de diciembre (días transcurridos), menos los ausentismos de los tipos escogidos (libro
--       dbENC97/dbDET97: cve147 tipo, cve356 rama de la incapacidad, num106 días; con corte administrativo sólo hasta
--       la fecha de corte del periodo actual); días de aguinaldo del tipo de integración (dbENC4/dbDET4, el primer
--       escalón mayor que los años cumplidos; sin él, los 15 de ley) x días trabajados / 365 x sueldo diario.
--   sp_CLS_AGUINALDO_AfectaAguinaldoNomina_(@TIPONOMINA, @CVEEMPRESA): el concepto 30 (días en CAP1, importe en CAP2)
--       de cada trabajador del último cálculo pasa a la nómina actual de ese tipo (dbTRABNOMI_ACT).
--   sp_CLS_AGUINALDO_GetAusentismosAguinaldoByTrabajador_(@CLAVE_TRABAJADOR, @fecha_alta_reingreso): sus ausentismos
--       del año por tipo (NA210010).
--
-- Ajuste anual de ISR con el aguinaldo (NA200010 Ajuste -> NA110010 -> NA220010): la forma calcula el impuesto anual
-- (CLS_IMPUESTOS, tabla anual) y su diferencia con lo retenido; la base la arma el procedimiento:
--   dbAJUSTE_AGUINALDO   el último cálculo (GetAjusteAnual_ no lleva parámetros), un renglón por trabajador
--   sp_CLS_AGUINALDO_CalculoAjusteAnual_(@anio, @fecha_ingreso_mayor, @dias_mayor, @ingreso_mayor, @prevision_social,
--       @proyeccion_dias, @aguinaldo, @CLAVES_AUSENTISMO, @CLAVE_INCAPACIDADES, @TIPONOMINA, @SUCURSALES, @CVEEMPRESA,
--       @APLICACRED): trabajadores activos de la empresa (y sucursales). Acumulados del año (dbTrabAcum_A): ingreso =
--       conceptos P, exento = EXEN, ISR retenido = conceptos D de nombre ISR o ISPT; con @aguinaldo se suma el aguinaldo
--       del último cálculo (exento hasta 30 UMA, art. 93-XIV LISR); la proyección es el sueldo diario x @proyeccion_dias;
--       con @prevision_social lo acumulado de fondo de ahorro, vales de despensa, gastos médicos y viáticos no grava.
--       Ajuste 'NO' (art. 97 LISR) para quien ingresó después de @fecha_ingreso_mayor, trabajó menos de @dias_mayor días
--       o pasa de @ingreso_mayor (si no es 0).
--   sp_CLS_AGUINALDO_UpdateTrabajadorAjuste_ / UpdateTrabajadorAjusteEstatus_: la diferencia que calculó la forma y el
--       ajuste SI/NO de un renglón; AfectaAjusteAnualNomina_(@TIPONOMINA, @INCLUYEAGUINALDO, @CVEEMPRESA): la diferencia
--       de los renglones en 'SI' entra a la nómina actual como concepto 51D (y con @INCLUYEAGUINALDO también el
--       aguinaldo, como AfectaAguinaldoNomina_); GetAusentismosAjusteByTrabajador_ sus ausentismos del año;
--       GetNominaActual_ el periodo actual de cada tipo de nómina.
--
-- PTU (arts. 117-131 LFT: el monto se divide en dos mitades, una por días trabajados en el año y otra en proporción al
-- salario del año; el salario diario se topa con @sd_tope, el del trabajador de planta mejor pagado más 20 %, art. 127-II;
-- participan quienes trabajaron al menos @Dias_Vig días, art. 127-VII):
--   dbPTU_CALC   el último reparto por empresa (lo que muestra PT100010 y lo que pasa a la nómina)
--   sp_CLS_PTU_CalculoDePtu_ / sp_CLS_PTU_CalculoDePtuSdoAcum_(@anio, @monto_repartir, @CLAVES_AUSENTISMO,
--       @CLAVE_INCAPACIDADES, @tipo_calculo, @CLAVE_EMPRESA, @sd_tope, @aplica_ause, @Dias_Vig): las listas son claves entre
--       comillas ('F','I'); el primero toma como salario del año el sueldo diario x días trabajados, el segundo lo
--       acumulado en el año de los conceptos SUELDO y VACACIONES (dbTrabAcum_A). Con @aplica_ause = 1 se restan los
--       ausentismos de esos tipos (o ramas de incapacidad); @tipo_calculo se recibe como lo manda CLS_PTU.
--   sp_CLS_PTU_AfectaPtuNomina_(@CLAVE_COMPANIA): el concepto 31 (PTU PAGO, importe en CAP2) de cada trabajador del
--       último reparto pasa a la nómina actual del primer tipo de nómina de la empresa.
--   sp_CLS_PTU_GetAusentismosPtuByTrabajador_ / sp_CLS_PTU_GetMovimientosPtuByTrabajador_(@CLAVE_TRABAJADOR, @anio):
--       ausentismos por tipo y movimientos de salario del año (PT210010).
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

-- ---------------------------------------------------------------------------------------------------------
-- Aguinaldo
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbAGUINALDO_CALC (
    ID                   serial PRIMARY KEY,
    CLAVE_EMPRESA        citext NOT NULL,
    TIPONOMINA           citext NOT NULL,
    EJERCICIO            int NOT NULL,
    CLAVE_TRABAJADOR     citext NOT NULL,
    nombre_completo      citext NULL,
    sucursal             citext NULL,
    fecha_alta_reingreso timestamp NULL,
    CLAVE_FACTOR         citext NULL,
    antiguedad           int NOT NULL DEFAULT 0,
    dias_aguinaldo       float NOT NULL DEFAULT 0,
    dias_transcurridos   int NOT NULL DEFAULT 0,
    ausentismos          float NOT NULL DEFAULT 0,
    dias_trabajados      float NOT NULL DEFAULT 0,
    dias_aguinaldo_real  float NOT NULL DEFAULT 0,
    sueldo_diario        float NOT NULL DEFAULT 0,
    aguinaldo            float NOT NULL DEFAULT 0
);

-- Días de ausentismo del trabajador entre dos fechas, de los tipos (o ramas de incapacidad) de las listas.
CREATE OR REPLACE FUNCTION agui_ausentismos_(clave_trabajador citext, desde date, hasta date, tipos citext[], ramas citext[])
RETURNS float
LANGUAGE sql STABLE AS $f$
    SELECT coalesce(sum(coalesce(d.num106, 1)), 0)::float
      FROM dbENC97 a JOIN dbDET97 d ON d.NUM_DOC = a.NUM_DOC
     WHERE a.cve146 = $1 AND d.fha194::date BETWEEN $2 AND $3
       AND (d.cve147 = ANY ($4) OR d.cve356 = ANY ($5))
$f$;

-- Días de la prestación (num2 aguinaldo, num3 vacaciones, num4 prima, num7 factor de integración) del tipo de
-- integración para los años cumplidos (también la usa 091 para el factor del SDI).
CREATE OR REPLACE FUNCTION agui_prestacion_(clave_empresa citext, clave_factor citext, anios int)
RETURNS TABLE (dias_aguinaldo float, dias_vacaciones float, prima float, factor float)
LANGUAGE sql STABLE AS $f$
    SELECT d.num2, d.num3, d.num4, d.num7 FROM dbENC4 e JOIN dbDET4 d ON d.NUM_DOC = e.NUM_DOC
     WHERE e.clave_empresa = $1 AND e.cve6 = $2 AND d.cve9 > $3
     ORDER BY d.cve9 LIMIT 1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_AGUINALDO_CalculoAguinaldo_(claves_ausentismo citext, clave_incapacidades citext,
    t_t_kardex citext, t_t_aguinaldo citext, tiponomina citext, sucursales citext, cveempresa citext, ejercicio citext,
    aplicacorte citext DEFAULT 'NO')
RETURNS TABLE (ID int, CLAVE_TRABAJADOR citext, nombre_completo citext, sucursal citext, fecha_alta_reingreso timestamp,
               CLAVE_FACTOR citext, antiguedad int, dias_aguinaldo float, dias_transcurridos int, ausentismos float,
               dias_trabajados float, dias_aguinaldo_real float, sueldo_diario float, aguinaldo float)
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE
    v_anio int := coalesce(nullif(trim(ejercicio), ''), extract(year FROM now())::text)::int;
    v_ini date := make_date(v_anio, 1, 1);
    v_fin date := make_date(v_anio, 12, 31);
    v_corte date := v_fin;
BEGIN
    IF upper(coalesce(aplicacorte, 'NO')) = 'SI' THEN
        SELECT least(v_fin, coalesce(d.fha539, d.fha65)::date) INTO v_corte
          FROM dbENC46 e JOIN dbDET46 d ON d.NUM_DOC = e.NUM_DOC AND d.cve64 = e.txt61
         WHERE e.clave_empresa = cveempresa AND e.cve63 = tiponomina;
        v_corte := coalesce(v_corte, v_fin);
    END IF;
    DELETE FROM dbAGUINALDO_CALC c WHERE c.CLAVE_EMPRESA = cveempresa AND c.TIPONOMINA = tiponomina AND c.EJERCICIO = v_anio;
    INSERT INTO dbAGUINALDO_CALC (CLAVE_EMPRESA, TIPONOMINA, EJERCICIO, CLAVE_TRABAJADOR, nombre_completo, sucursal,
           fecha_alta_reingreso, CLAVE_FACTOR, antiguedad, dias_aguinaldo, dias_transcurridos, ausentismos, dias_trabajados,
           dias_aguinaldo_real, sueldo_diario, aguinaldo)
    SELECT cveempresa, tiponomina, v_anio, x.cve107, x.nombre, x.cve111, x.alta, x.factor, x.anios, x.dias, x.transcurridos,
           x.aus, greatest(x.transcurridos - x.aus, 0),
           round((x.dias * greatest(x.transcurridos - x.aus, 0) / 365.0)::numeric, 4),
           x.sd, round((x.dias * greatest(x.transcurridos - x.aus, 0) / 365.0 * x.sd)::numeric, 2)
      FROM (SELECT t.cve107, trim(coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, '')) AS nombre,
                   t.cve111, greatest(t.fha90::date, v_ini)::timestamp AS alta,
                   coalesce(nullif(t.TIPO_FACTOR, ''), t.cve329) AS factor,
                   (date_part('year', age(v_fin, t.fha90::date)))::int AS anios,
                   coalesce((SELECT p.dias_aguinaldo FROM agui_prestacion_(t.cve340, coalesce(nullif(t.TIPO_FACTOR, ''), t.cve329),
                             (date_part('year', age(v_fin, t.fha90::date)))::int) p), 15) AS dias,
                   (v_fin - greatest(t.fha90::date, v_ini) + 1) AS transcurridos,
                   agui_ausentismos_(t.cve107, greatest(t.fha90::date, v_ini), v_corte,
                                     calc_claves_filtro(claves_ausentismo), calc_claves_filtro(clave_incapacidades)) AS aus,
                   coalesce(t.num65, 0) AS sd
              FROM dbENC77 t
             WHERE t.NUM_DOC > 0 AND t.cve340 = cveempresa AND upper(coalesce(t.cve343, 'NO')) = 'SI'
               AND t.fha90::date <= v_fin
               AND (cardinality(calc_claves_filtro(sucursales)) = 0 OR t.cve111 = ANY (calc_claves_filtro(sucursales)))
               AND (cardinality(calc_claves_filtro(t_t_kardex)) = 0 OR t.cve329 = ANY (calc_claves_filtro(t_t_kardex)))) x
     WHERE cardinality(calc_claves_filtro(t_t_aguinaldo)) = 0 OR x.factor = ANY (calc_claves_filtro(t_t_aguinaldo))
     ORDER BY x.cve107;
    RETURN QUERY SELECT c.ID, c.CLAVE_TRABAJADOR, c.nombre_completo, c.sucursal, c.fecha_alta_reingreso, c.CLAVE_FACTOR,
                        c.antiguedad, c.dias_aguinaldo, c.dias_transcurridos, c.ausentismos, c.dias_trabajados,
                        c.dias_aguinaldo_real, c.sueldo_diario, c.aguinaldo
                   FROM dbAGUINALDO_CALC c
                  WHERE c.CLAVE_EMPRESA = cveempresa AND c.TIPONOMINA = tiponomina AND c.EJERCICIO = v_anio
                  ORDER BY c.CLAVE_TRABAJADOR;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_AGUINALDO_AfectaAguinaldoNomina_(tiponomina citext, cveempresa citext)
RETURNS TABLE (AFECTADOS int)
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE v_periodo citext; v_anio int; n int;
BEGIN
    SELECT e.txt61 INTO v_periodo FROM dbENC46 e WHERE e.clave_empresa = cveempresa AND e.cve63 = tiponomina;
    SELECT max(c.EJERCICIO) INTO v_anio FROM dbAGUINALDO_CALC c WHERE c.CLAVE_EMPRESA = cveempresa AND c.TIPONOMINA = tiponomina;
    DELETE FROM dbTRABNOMI_ACT m USING dbAGUINALDO_CALC c
     WHERE c.CLAVE_EMPRESA = cveempresa AND c.TIPONOMINA = tiponomina AND c.EJERCICIO = v_anio
       AND m.CLAVE_TRABAJADOR = c.CLAVE_TRABAJADOR AND m.clave_empresa = cveempresa AND m.CLAVE_PERIODO = v_periodo
       AND m.CLAVE_CONCEPTO = '30';
    INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, clave_empresa, CLAVE_NOMINA, CLAVE_PERIODO, CLAVE_CONCEPTO, CAP1, CAP2)
    SELECT c.CLAVE_TRABAJADOR, cveempresa, tiponomina, v_periodo, '30', c.dias_aguinaldo_real, c.aguinaldo
      FROM dbAGUINALDO_CALC c
     WHERE c.CLAVE_EMPRESA = cveempresa AND c.TIPONOMINA = tiponomina AND c.EJERCICIO = v_anio AND c.aguinaldo <> 0
       AND v_periodo IS NOT NULL;
    GET DIAGNOSTICS n = ROW_COUNT;
    RETURN QUERY SELECT n;
END
$f$;

-- Ausentismos del trabajador entre dos fechas por tipo y rama (el detalle de aguinaldo, ajuste y PTU).
CREATE OR REPLACE FUNCTION agui_detalle_ausentismos_(clave_trabajador citext, desde date, hasta date)
RETURNS TABLE (CLAVE_AUSENTISMO citext, descripcion citext, CLAVE_RAMA citext, cantidad float)
LANGUAGE sql STABLE AS $f$
    SELECT d.cve147, max(d.txt195)::citext, coalesce(d.cve356, ''), sum(coalesce(d.num106, 1))::float
      FROM dbENC97 a JOIN dbDET97 d ON d.NUM_DOC = a.NUM_DOC
     WHERE a.cve146 = $1 AND d.fha194::date BETWEEN $2 AND $3
     GROUP BY d.cve147, coalesce(d.cve356, '')
     ORDER BY 1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_AGUINALDO_GetAusentismosAguinaldoByTrabajador_(clave_trabajador citext, fecha_alta_reingreso timestamp)
RETURNS TABLE (CLAVE_AUSENTISMO citext, descripcion citext, CLAVE_RAMA citext, cantidad float)
LANGUAGE sql STABLE AS $f$
    SELECT * FROM agui_detalle_ausentismos_($1, $2::date, make_date(extract(year FROM $2)::int, 12, 31))
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Ajuste anual con aguinaldo
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbAJUSTE_AGUINALDO (
    ID                    serial PRIMARY KEY,
    CLAVE_EMPRESA         citext NOT NULL,
    TIPONOMINA            citext NULL,
    ANIO                  int NOT NULL,
    CLAVE_TRABAJADOR      citext NOT NULL,
    nombre_completo       citext NULL,
    sucursal              citext NULL,
    fecha_alta_reingreso  timestamp NULL,
    CLAVE_FACTOR          citext NULL,
    dias_transcurridos    float NOT NULL DEFAULT 0,
    ausentismos           float NOT NULL DEFAULT 0,
    dias_trabajados       float NOT NULL DEFAULT 0,
    sueldo_diario         float NOT NULL DEFAULT 0,
    devengado_manifestado float NOT NULL DEFAULT 0,
    ingreso_anual         float NOT NULL DEFAULT 0,
    exento_anual          float NOT NULL DEFAULT 0,
    aguinaldo             float NOT NULL DEFAULT 0,
    exento_aguinaldo      float NOT NULL DEFAULT 0,
    total_exento          float NOT NULL DEFAULT 0,
    proyeccion_dias       float NOT NULL DEFAULT 0,
    proyeccion_isr        float NOT NULL DEFAULT 0,
    gravado_anual         float NOT NULL DEFAULT 0,
    fondo_ahorro          float NOT NULL DEFAULT 0,
    vales_despensa        float NOT NULL DEFAULT 0,
    prima_gastos_medicos  float NOT NULL DEFAULT 0,
    viaticos              float NOT NULL DEFAULT 0,
    total                 float NOT NULL DEFAULT 0,
    isr_retenido          float NOT NULL DEFAULT 0,
    isr_141               float NOT NULL DEFAULT 0,
    subs                  float NOT NULL DEFAULT 0,
    cred_anual            float NOT NULL DEFAULT 0,
    diferencia            float NOT NULL DEFAULT 0,
    ajuste                citext NOT NULL DEFAULT 'SI'
);

CREATE OR REPLACE FUNCTION sp_CLS_AGUINALDO_CalculoAjusteAnual_(anio int, fecha_ingreso_mayor timestamp, dias_mayor int,
    ingreso_mayor float, prevision_social boolean, proyeccion_dias int, aguinaldo boolean, claves_ausentismo citext,
    clave_incapacidades citext, tiponomina citext, sucursales citext, cveempresa citext, aplicacred citext)
RETURNS SETOF dbAJUSTE_AGUINALDO
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE
    v_ini date := make_date(anio, 1, 1);
    v_fin date := make_date(anio, 12, 31);
    v_uma float;
BEGIN
    SELECT coalesce(max(p.UMA_DIARIO), 108.57) INTO v_uma FROM dbPARAMS02 p WHERE p.CLAVE_COMPANIA = cveempresa;
    DELETE FROM dbAJUSTE_AGUINALDO;
    INSERT INTO dbAJUSTE_AGUINALDO (CLAVE_EMPRESA, TIPONOMINA, ANIO, CLAVE_TRABAJADOR, nombre_completo, sucursal,
           fecha_alta_reingreso, CLAVE_FACTOR, dias_transcurridos, ausentismos, dias_trabajados, sueldo_diario,
           devengado_manifestado, ingreso_anual, exento_anual, aguinaldo, exento_aguinaldo, total_exento, proyeccion_dias,
           gravado_anual, fondo_ahorro, vales_despensa, prima_gastos_medicos, viaticos, total, isr_retenido, ajuste)
    SELECT cveempresa, tiponomina, anio, x.cve107, x.nombre, x.cve111, x.alta, x.factor, x.dias, x.aus,
           greatest(x.dias - x.aus, 0), x.sd, round((x.sd * greatest(x.dias - x.aus, 0))::numeric, 2), x.ingreso, x.exento,
           x.agui, least(x.agui, round((30 * v_uma)::numeric, 2)), x.exento + least(x.agui, round((30 * v_uma)::numeric, 2)),
           coalesce(proyeccion_dias, 0),
           round((x.ingreso + x.agui + x.sd * coalesce(proyeccion_dias, 0) - x.exento - least(x.agui, round((30 * v_uma)::numeric, 2))
                  - (CASE WHEN prevision_social THEN x.fondo + x.vales + x.gastos + x.viaticos ELSE 0 END))::numeric, 2),
           x.fondo, x.vales, x.gastos, x.viaticos,
           round((x.ingreso + x.agui + x.sd * coalesce(proyeccion_dias, 0))::numeric, 2), x.isr,
           (CASE WHEN x.fha90 > fecha_ingreso_mayor::date OR x.dias - x.aus < coalesce(dias_mayor, 0)
                      OR (coalesce(ingreso_mayor, 0) > 0 AND x.ingreso + x.agui > ingreso_mayor) THEN 'NO' ELSE 'SI' END)
      FROM (SELECT t.cve107, trim(coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, '')) AS nombre,
                   t.cve111, t.fha90::date AS fha90, greatest(t.fha90::date, v_ini)::timestamp AS alta,
                   coalesce(nullif(t.TIPO_FACTOR, ''), t.cve329) AS factor, coalesce(t.num65, 0) AS sd,
                   (v_fin - greatest(t.fha90::date, v_ini) + 1)::float AS dias,
                   agui_ausentismos_(t.cve107, greatest(t.fha90::date, v_ini), v_fin,
                                     calc_claves_filtro(claves_ausentismo), calc_claves_filtro(clave_incapacidades)) AS aus,
                   (CASE WHEN aguinaldo THEN coalesce((SELECT c.aguinaldo FROM dbAGUINALDO_CALC c
                                                        WHERE c.CLAVE_EMPRESA = cveempresa AND c.EJERCICIO = anio
                                                          AND c.CLAVE_TRABAJADOR = t.cve107 ORDER BY c.ID DESC LIMIT 1), 0)
                         ELSE 0 END) AS agui,
                   a.*
              FROM dbENC77 t
              CROSS JOIN LATERAL (
                    SELECT coalesce(sum(x.Anual) FILTER (WHERE c.cve94 = 'P'), 0) AS ingreso,
                           coalesce(sum(x.Anual) FILTER (WHERE x.CLAVE_CONCEPTO = 'EXEN'), 0) AS exento,
                           coalesce(sum(x.Anual) FILTER (WHERE c.cve94 = 'D' AND c.txt79 IN ('ISR', 'ISPT')), 0) AS isr,
                           coalesce(sum(x.Anual) FILTER (WHERE c.txt79 LIKE 'FONDO%AHORRO%'), 0) AS fondo,
                           coalesce(sum(x.Anual) FILTER (WHERE c.txt79 LIKE 'VALES%'), 0) AS vales,
                           coalesce(sum(x.Anual) FILTER (WHERE c.txt79 LIKE '%GASTOS%MEDICOS%'), 0) AS gastos,
                           coalesce(sum(x.Anual) FILTER (WHERE c.txt79 LIKE '%VIATICOS%'), 0) AS viaticos
                      FROM dbTrabAcum_A x
                      LEFT JOIN LATERAL (SELECT k.cve94, k.txt79 FROM dbENC49 k WHERE k.cve93 = x.CLAVE_CONCEPTO LIMIT 1) c ON true
                     WHERE x.CLAVE_TRABAJADOR = t.cve107 AND x.clave_empresa = cveempresa AND x.ANIO = anio) a
             WHERE t.NUM_DOC > 0 AND t.cve340 = cveempresa AND upper(coalesce(t.cve343, 'NO')) = 'SI' AND t.fha90::date <= v_fin
               AND (cardinality(calc_claves_filtro(sucursales)) = 0 OR t.cve111 = ANY (calc_claves_filtro(sucursales)))) x
     ORDER BY x.cve107;
    RETURN QUERY SELECT * FROM dbAJUSTE_AGUINALDO j ORDER BY j.CLAVE_TRABAJADOR;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_AGUINALDO_GetAjusteAnual_()
RETURNS SETOF dbAJUSTE_AGUINALDO
LANGUAGE sql STABLE AS $f$ SELECT * FROM dbAJUSTE_AGUINALDO j ORDER BY j.CLAVE_TRABAJADOR $f$;

CREATE OR REPLACE FUNCTION sp_CLS_AGUINALDO_UpdateTrabajadorAjusteEstatus_(id_trabajador int, ajuste citext)
RETURNS TABLE (RESULTADO int)
LANGUAGE plpgsql AS $f$
BEGIN
    UPDATE dbAJUSTE_AGUINALDO j SET ajuste = upper(trim($2)), diferencia = CASE WHEN upper(trim($2)) = 'SI' THEN j.diferencia ELSE 0 END
     WHERE j.ID = $1;
    RETURN QUERY SELECT 0;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_AGUINALDO_UpdateTrabajadorAjuste_(clave_trabajador citext, ajuste float)
RETURNS TABLE (RESULTADO int)
LANGUAGE plpgsql AS $f$
BEGIN
    UPDATE dbAJUSTE_AGUINALDO j SET diferencia = CASE WHEN j.ajuste = 'SI' THEN round($2::numeric, 2)::float ELSE 0 END
     WHERE j.CLAVE_TRABAJADOR = $1;
    RETURN QUERY SELECT 0;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_AGUINALDO_AfectaAjusteAnualNomina_(tiponomina citext, incluyeaguinaldo boolean, cveempresa citext)
RETURNS TABLE (AFECTADOS int)
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE v_periodo citext; n int;
BEGIN
    SELECT e.txt61 INTO v_periodo FROM dbENC46 e WHERE e.clave_empresa = cveempresa AND e.cve63 = tiponomina;
    IF v_periodo IS NULL THEN
        RAISE EXCEPTION 'El tipo de nómina % de la empresa % no tiene periodo actual', tiponomina, cveempresa;
    END IF;
    DELETE FROM dbTRABNOMI_ACT m USING dbAJUSTE_AGUINALDO j
     WHERE j.CLAVE_EMPRESA = cveempresa AND m.CLAVE_TRABAJADOR = j.CLAVE_TRABAJADOR AND m.clave_empresa = cveempresa
       AND m.CLAVE_NOMINA = tiponomina AND m.CLAVE_PERIODO = v_periodo AND m.CLAVE_CONCEPTO = '51D';
    INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, clave_empresa, CLAVE_NOMINA, CLAVE_PERIODO, CLAVE_CONCEPTO, CAP1, TOTAL)
    SELECT j.CLAVE_TRABAJADOR, cveempresa, tiponomina, v_periodo, '51D', j.diferencia, j.diferencia
      FROM dbAJUSTE_AGUINALDO j WHERE j.CLAVE_EMPRESA = cveempresa AND j.ajuste = 'SI' AND j.diferencia <> 0;
    GET DIAGNOSTICS n = ROW_COUNT;
    IF incluyeaguinaldo THEN
        PERFORM sp_CLS_AGUINALDO_AfectaAguinaldoNomina_(tiponomina, cveempresa);
    END IF;
    RETURN QUERY SELECT n;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_AGUINALDO_GetAusentismosAjusteByTrabajador_(clave_trabajador citext, fecha_alta_reingreso timestamp,
    anio int)
RETURNS TABLE (CLAVE_AUSENTISMO citext, descripcion citext, CLAVE_RAMA citext, cantidad float)
LANGUAGE sql STABLE AS $f$
    SELECT * FROM agui_detalle_ausentismos_($1, greatest($2::date, make_date($3, 1, 1)), make_date($3, 12, 31))
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_AGUINALDO_GetNominaActual_()
RETURNS TABLE (CLAVE_EMPRESA citext, CLAVE_NOMINA citext, CLAVE_PERIODO citext)
LANGUAGE sql STABLE AS $f$ SELECT e.clave_empresa, e.cve63, e.txt61 FROM dbENC46 e WHERE e.NUM_DOC > 0 ORDER BY 1, 2 $f$;

-- ---------------------------------------------------------------------------------------------------------
-- PTU
-- ---------------------------------------------------------------------------------------------------------
-- Tipos de ausentismo de la empresa que el reparto puede descontar (PT100010), como los de 091.
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoAusentismosEmpresaByPTU_(cveempresa citext)
RETURNS TABLE (CLAVE_AUSENTISMO citext, descripcion citext, CLAVE_DESCRIPCION citext)
LANGUAGE sql STABLE AS $f$ SELECT * FROM sp_CLS_CATALOGOS_GetCatalogoAusentismosEmpresaByVariable_($1) $f$;

CREATE TABLE IF NOT EXISTS dbPTU_CALC (
    ID               serial PRIMARY KEY,
    CLAVE_EMPRESA    citext NOT NULL,
    ANIO             int NOT NULL,
    CLAVE_TRABAJADOR citext NOT NULL,
    Nombre           citext NULL,
    CLAVE_DEPTO      citext NULL,
    CLAVE_PUESTO     citext NULL,
    fecha_alta       timestamp NULL,
    fecha_baja       timestamp NULL,
    Estatus          citext NULL,
    Dias_Total       float NOT NULL DEFAULT 0,
    Ausentismo       float NOT NULL DEFAULT 0,
    Dias_Trabajados  float NOT NULL DEFAULT 0,
    Sueldo_Diario    float NOT NULL DEFAULT 0,
    Sueldo_Anual     float NOT NULL DEFAULT 0,
    Ptu_Dias         float NOT NULL DEFAULT 0,
    Ptu_Sueldo       float NOT NULL DEFAULT 0,
    Total            float NOT NULL DEFAULT 0
);

CREATE OR REPLACE FUNCTION ptu_calculo_(anio int, monto_repartir float, claves_ausentismo citext, clave_incapacidades citext,
    clave_empresa citext, sd_tope float, aplica_ause int, dias_vig int, acumulado boolean)
RETURNS SETOF dbPTU_CALC
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE
    v_ini date := make_date(anio, 1, 1);
    v_fin date := make_date(anio, 12, 31);
    v_dias float; v_sueldos float;
BEGIN
    DELETE FROM dbPTU_CALC c WHERE c.CLAVE_EMPRESA = clave_empresa;
    INSERT INTO dbPTU_CALC (CLAVE_EMPRESA, ANIO, CLAVE_TRABAJADOR, Nombre, CLAVE_DEPTO, CLAVE_PUESTO, fecha_alta, fecha_baja,
           Estatus, Dias_Total, Ausentismo, Dias_Trabajados, Sueldo_Diario, Sueldo_Anual)
    SELECT clave_empresa, anio, x.cve107, x.nombre, x.cve109, x.cve110, x.fha90, x.fha578, x.cve343, x.dias, x.aus,
           greatest(x.dias - x.aus, 0), x.sd,
           round((CASE WHEN acumulado
                       THEN (CASE WHEN coalesce(sd_tope, 0) > 0 THEN least(x.acum, sd_tope * greatest(x.dias - x.aus, 0)) ELSE x.acum END)
                       ELSE x.sd * greatest(x.dias - x.aus, 0) END)::numeric, 2)
      FROM (SELECT t.cve107, trim(coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, '')) AS nombre,
                   t.cve109, t.cve110, t.fha90, t.fha578, t.cve343,
                   (least(v_fin, coalesce(t.fha578::date, v_fin)) - greatest(v_ini, t.fha90::date) + 1)::float AS dias,
                   (CASE WHEN aplica_ause = 1
                         THEN agui_ausentismos_(t.cve107, greatest(v_ini, t.fha90::date), least(v_fin, coalesce(t.fha578::date, v_fin)),
                                                calc_claves_filtro(claves_ausentismo), calc_claves_filtro(clave_incapacidades))
                         ELSE 0 END) AS aus,
                   (CASE WHEN coalesce(sd_tope, 0) > 0 THEN least(coalesce(t.num65, 0), sd_tope) ELSE coalesce(t.num65, 0) END) AS sd,
                   coalesce((SELECT sum(a.Anual) FROM dbTrabAcum_A a JOIN dbENC49 c ON c.cve93 = a.CLAVE_CONCEPTO
                              WHERE a.CLAVE_TRABAJADOR = t.cve107 AND a.clave_empresa = t.cve340 AND a.ANIO = anio
                                AND c.txt79 IN ('SUELDO', 'VACACIONES')), 0) AS acum
              FROM dbENC77 t
             WHERE t.NUM_DOC > 0 AND t.cve340 = clave_empresa AND t.fha90::date <= v_fin
               AND (t.fha578 IS NULL OR t.fha578::date >= v_ini)) x
     WHERE x.dias - x.aus >= coalesce(dias_vig, 0) AND x.dias - x.aus > 0;
    SELECT sum(c.Dias_Trabajados), sum(c.Sueldo_Anual) INTO v_dias, v_sueldos FROM dbPTU_CALC c WHERE c.CLAVE_EMPRESA = clave_empresa;
    UPDATE dbPTU_CALC c
       SET Ptu_Dias = round((monto_repartir / 2 * c.Dias_Trabajados / nullif(v_dias, 0))::numeric, 2),
           Ptu_Sueldo = coalesce(round((monto_repartir / 2 * c.Sueldo_Anual / nullif(v_sueldos, 0))::numeric, 2), 0)
     WHERE c.CLAVE_EMPRESA = clave_empresa;
    UPDATE dbPTU_CALC c SET Total = round((c.Ptu_Dias + c.Ptu_Sueldo)::numeric, 2) WHERE c.CLAVE_EMPRESA = clave_empresa;
    RETURN QUERY SELECT * FROM dbPTU_CALC c WHERE c.CLAVE_EMPRESA = clave_empresa ORDER BY c.CLAVE_TRABAJADOR;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_PTU_CalculoDePtu_(anio int, monto_repartir float, claves_ausentismo citext,
    clave_incapacidades citext, tipo_calculo int, clave_empresa citext, sd_tope float, aplica_ause int, dias_vig int)
RETURNS SETOF dbPTU_CALC
LANGUAGE sql AS $f$ SELECT * FROM ptu_calculo_($1, $2, $3, $4, $6, $7, $8, $9, false) $f$;

CREATE OR REPLACE FUNCTION sp_CLS_PTU_CalculoDePtuSdoAcum_(anio int, monto_repartir float, claves_ausentismo citext,
    clave_incapacidades citext, tipo_calculo int, clave_empresa citext, sd_tope float, aplica_ause int, dias_vig int)
RETURNS SETOF dbPTU_CALC
LANGUAGE sql AS $f$ SELECT * FROM ptu_calculo_($1, $2, $3, $4, $6, $7, $8, $9, true) $f$;

CREATE OR REPLACE FUNCTION sp_CLS_PTU_AfectaPtuNomina_(clave_compania citext)
RETURNS TABLE (AFECTADOS int)
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE v_nomina citext; v_periodo citext; n int;
BEGIN
    SELECT e.cve63, e.txt61 INTO v_nomina, v_periodo FROM dbENC46 e WHERE e.clave_empresa = clave_compania ORDER BY e.cve63 LIMIT 1;
    DELETE FROM dbTRABNOMI_ACT m USING dbPTU_CALC c
     WHERE c.CLAVE_EMPRESA = clave_compania AND m.CLAVE_TRABAJADOR = c.CLAVE_TRABAJADOR AND m.clave_empresa = clave_compania
       AND m.CLAVE_NOMINA = v_nomina AND m.CLAVE_PERIODO = v_periodo AND m.CLAVE_CONCEPTO = '31';
    INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, clave_empresa, CLAVE_NOMINA, CLAVE_PERIODO, CLAVE_CONCEPTO, CAP2)
    SELECT c.CLAVE_TRABAJADOR, clave_compania, v_nomina, v_periodo, '31', c.Total
      FROM dbPTU_CALC c WHERE c.CLAVE_EMPRESA = clave_compania AND c.Total <> 0 AND v_periodo IS NOT NULL;
    GET DIAGNOSTICS n = ROW_COUNT;
    RETURN QUERY SELECT n;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_PTU_GetAusentismosPtuByTrabajador_(clave_trabajador citext, anio int)
RETURNS TABLE (CLAVE_AUSENTISMO citext, descripcion citext, CLAVE_RAMA citext, cantidad float)
LANGUAGE sql STABLE AS $f$ SELECT * FROM agui_detalle_ausentismos_($1, make_date($2, 1, 1), make_date($2, 12, 31)) $f$;

CREATE OR REPLACE FUNCTION sp_CLS_PTU_GetMovimientosPtuByTrabajador_(clave_trabajador citext, anio int)
RETURNS TABLE (fecha timestamp, TIPO_MOVIMIENTO citext, ORIGEN citext, salario_diario float, salario_integrado float)
LANGUAGE sql STABLE AS $f$
    SELECT d.fha188, d.cve144, d.cve145, d.num102, d.num104
      FROM dbENC89 e JOIN dbDET89 d ON d.CVE_ENC = e.CVE_ENC
     WHERE e.cve139 = $1 AND extract(year FROM d.fha188) = $2
     ORDER BY d.fha188, d.IDDET
$f$;
