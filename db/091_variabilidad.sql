-- Lo que pide a la base del sistema (esquema espirit) VARIABILIDAD (070) a través de su CLS_IMSS.
-- Tablas de 030 que se usan tal cual: dbENC77 trabajadores (cve107 clave, txt91/txt92/txt93 paterno, materno, nombre,
-- fha90 ingreso, ANTIGUEDAD, TIPO_FACTOR, num316 factor, num65/num66/num67 sueldo diario, variable, integrado,
-- num273 integrado Infonavit, cve343 activo).
-- Procedimientos:
--   sp_CLS_IMSS_GatKardexVariableDeImss_()   kardex de salario variable IMSS de los trabajadores activos (NC400010,
--                                            clave 40), con las columnas que NC400010 muestra. Ninguna tabla conocida
--                                            guarda el número de afiliación: numero_afiliacion sale vacío.
--   y los sp_CLS_IMSS_*_ de las claves 41/44 (variabilidad bimestral), 50 (aumento masivo), 52 (borrado de movimientos),
--   53 (acreditados) y 55 (recálculo del SDI), descritos abajo. Cada afectación es un movimiento de salario (cve144 'M')
--   del book de movimientos afiliatorios dbENC89/dbDET89 (cve145 su origen) y actualiza los salarios de dbENC77.
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

CREATE OR REPLACE FUNCTION sp_CLS_IMSS_GatKardexVariableDeImss_()
RETURNS TABLE (CLAVE_TRABAJADOR citext, nombre_completo citext, numero_afiliacion citext, fecha_ingreso timestamp,
               antiguedad float, tipo_factor citext, factor_integracion float, sueldo_diario float,
               sueldo_variable float, sueldo_integrado float, sueldo_infonavit float)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve107,
           (coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, ''))::citext,
           NULL::citext,
           t.fha90, t.ANTIGUEDAD, t.TIPO_FACTOR, t.num316, t.num65, t.num66, t.num67, t.num273
      FROM dbENC77 t
     WHERE t.cve343 = 'SI'
     ORDER BY t.cve107
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Registros patronales (book dbENC128 de 080: cve13 registro, cve14 zona, num156 prima de riesgo) y el de la sucursal
-- (dbENC7.txt163); los catálogos de 014 que leen NC530010 y los prefiltros.
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoRegistrosPatronales_()
RETURNS TABLE (CLAVE_REGISTRO citext, nombre_registro citext, "CLAVE_REGISTRO-nombre_registro" citext, zona citext)
LANGUAGE sql STABLE AS $f$
    SELECT r.cve13, 'ZONA ' || coalesce(r.cve14, ''), r.cve13 || ' - ZONA ' || coalesce(r.cve14, ''), r.cve14
      FROM dbENC128 r WHERE r.cve13 IS NOT NULL ORDER BY r.cve13
$f$;

-- Tipos de ausentismo de la empresa que se descuentan del salario variable (NC410011): clave y "clave - descripción";
-- la incapacidad es el tipo I.
CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoAusentismosEmpresaByVariable_(cveempresa citext)
RETURNS TABLE (CLAVE_AUSENTISMO citext, descripcion citext, CLAVE_DESCRIPCION citext)
LANGUAGE sql STABLE AS $f$
    SELECT a.cve18, a.txt14, (a.cve18 || ' - ' || coalesce(a.txt14, ''))::citext FROM dbTIPO_AUSENTISMO a
     WHERE a.cve_empresa = $1 ORDER BY a.cve18
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Variabilidad bimestral (clave 41: NC410011 -> NC420010; consulta clave 44: NC440010 -> NC440020)
-- Art. 30 LSS: la parte variable del SDI es lo que el trabajador percibió en el bimestre por los conceptos variables
-- (dbIMSS_CONCEPTOS_VARIABLES, de sus acumulados dbTrabAcum_B) entre los días del bimestre (calendario, o los días
-- de sus periodos) menos los ausentismos e incapacidades escogidos. SDI nuevo = sueldo diario x factor de
-- integración (dbDET4 por antigüedad, si no el del trabajador) + parte variable, tope 25 UMA.
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbIMSS_CONCEPTOS_VARIABLES (
    CLAVE_CONCEPTO citext NOT NULL PRIMARY KEY
);
INSERT INTO dbIMSS_CONCEPTOS_VARIABLES VALUES ('03'), ('10'), ('19'), ('22'), ('29'), ('40'), ('41') ON CONFLICT DO NOTHING;

CREATE TABLE IF NOT EXISTS dbIMSS_VARIABILIDAD (
    ID                  serial PRIMARY KEY,
    CLAVE_EMPRESA       citext NOT NULL,
    EJERCICIO           int NOT NULL,
    BIMESTRE            int NOT NULL,
    FECHA_APLICACION    timestamp NULL,
    CLAVE_TRABAJADOR    citext NOT NULL,
    nombre_completo     citext NULL,
    sucursal            citext NULL,
    dessucursal         citext NULL,
    regpat              citext NULL,
    numero_afiliacion   citext NULL,
    fecha_ingreso       timestamp NULL,
    tiponomina          citext NULL,
    tipo_factor         citext NULL,
    antiguedad          int NOT NULL DEFAULT 0,
    nuevo_factor        float NOT NULL DEFAULT 0,
    dias_bimestre       float NOT NULL DEFAULT 0,
    total_ausentismos   float NOT NULL DEFAULT 0,
    total_incapacidades float NOT NULL DEFAULT 0,
    dias_aplicar        float NOT NULL DEFAULT 0,
    salario_diario      float NOT NULL DEFAULT 0,
    total_variabilidad  float NOT NULL DEFAULT 0,
    total_prevision     float NOT NULL DEFAULT 0,
    nuevo_variable      float NOT NULL DEFAULT 0,
    nuevo_integrado     float NOT NULL DEFAULT 0,
    nuevo_infonavit     float NOT NULL DEFAULT 0,
    sueldo_posterior    boolean NOT NULL DEFAULT false,
    AFECTADO            boolean NOT NULL DEFAULT false
);

-- Las claves de un campo en un filtro de texto de las pantallas ("AND (s.txt163 in ('X'))", "CLAVE_DEPTO in ('A','B')").
CREATE OR REPLACE FUNCTION imss_filtro_(cadena citext, campo text)
RETURNS citext[]
LANGUAGE sql IMMUTABLE AS $f$
    SELECT CASE WHEN $2 = '' THEN calc_claves_filtro($1)
                ELSE coalesce(calc_claves_filtro((regexp_match(coalesce($1, '')::text, $2 || '\s+in\s*\(([^)]*)\)', 'i'))[1]::citext), '{}') END
$f$;

-- Nuevo movimiento de salario del trabajador (book dbENC89/dbDET89): cve145 su origen (AM aumento masivo, CV cálculo de
-- variables, MS movimiento de sueldo / SDI); actualiza los salarios del kárdex (dbENC77).
CREATE OR REPLACE FUNCTION imss_movimiento_(clave_trabajador citext, clave_empresa citext, fecha timestamp, origen citext,
    sd float, variable float, sdi float, infonavit float)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE v_enc int;
BEGIN
    SELECT e.CVE_ENC INTO v_enc FROM dbENC89 e WHERE e.cve139 = clave_trabajador AND e.clave_empresa = clave_empresa
     ORDER BY e.CVE_ENC LIMIT 1;
    IF v_enc IS NULL THEN
        v_enc := (SELECT coalesce(max(e.CVE_ENC), 0) + 1 FROM dbENC89 e);
        INSERT INTO dbENC89 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve139, clave_empresa)
        VALUES (v_enc, v_enc, now(), 'ADMIN', clave_trabajador, clave_empresa);
    END IF;
    INSERT INTO dbDET89 (idDet, CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, fha188, fha189, cve144, cve145, num102, num103, num104, num272)
    SELECT coalesce(max(d.idDet), 0) + 1, v_enc, v_enc, now(), 'ADMIN', fecha, fecha, 'M', origen, sd, variable, sdi, infonavit
      FROM dbDET89 d;
    UPDATE dbENC77 t SET num65 = sd, num66 = variable, num67 = sdi, num273 = infonavit, num316 = CASE WHEN sd > 0
           THEN round(((sdi - variable) / sd)::numeric, 4) ELSE t.num316 END
     WHERE t.cve107 = clave_trabajador AND t.cve340 = clave_empresa;
END
$f$;

-- Trabajadores de la empresa en los registros patronales (por su sucursal), vigentes o también las bajas.
CREATE OR REPLACE FUNCTION imss_trabajadores_(cveempresa citext, regpat citext, bajas boolean)
RETURNS SETOF dbENC77
LANGUAGE sql STABLE AS $f$
    SELECT t.* FROM dbENC77 t LEFT JOIN dbENC7 s ON s.cve16 = t.cve111 AND s.clave_empresa = t.cve340
     WHERE t.NUM_DOC > 0 AND t.cve340 = $1 AND ($3 OR upper(coalesce(t.cve343, 'NO')) = 'SI')
       AND (cardinality(imss_filtro_($2, '')) = 0 OR s.txt163 = ANY (imss_filtro_($2, '')))
$f$;

-- Periodos de la empresa que terminan en el bimestre: APLICA 'SI' cuando todos están cerrados.
CREATE OR REPLACE FUNCTION sp_CLS_IMSS_GetValidaPeriodosBimestrales_(ejercicio int, bimestre int, cveempresa citext)
RETURNS TABLE (PERIODO citext, ESTADO citext, APLICA citext)
LANGUAGE sql STABLE AS $f$
    SELECT d.cve64, d.txt388,
           (CASE WHEN bool_and(upper(d.txt388) = 'CERRADO') OVER () THEN 'SI' ELSE 'NO' END)::citext
      FROM dbENC46 e JOIN dbDET46 d ON d.NUM_DOC = e.NUM_DOC
     WHERE e.clave_empresa = $3 AND coalesce(d.Ejercicio, extract(year FROM d.fha65)::int) = $1
       AND (extract(month FROM d.fha65)::int + 1) / 2 = $2
     ORDER BY d.cve64
$f$;

-- Periodos abiertos de la empresa (NC420011 los muestra cuando la afectación no procede).
CREATE OR REPLACE FUNCTION sp_CLS_IMSS_GetDetallePeriodosError_(cveempresa citext)
RETURNS TABLE (TIPONOM citext, PERIODO citext, SECUENCIA int, NUMPERIODOS int, MES int, INIMES citext, FINMES citext,
               INIBIM citext, FINBIM citext, ESTADO citext)
LANGUAGE sql STABLE AS $f$
    SELECT (v.periodo).clave_nomina, (v.periodo).clave_periodo, (v.periodo).secuencia_actual, (v.periodo).secuencias_mes,
           extract(month FROM (v.periodo).fecha_final)::int,
           (CASE WHEN (v.periodo).mes_inicio THEN 'SI' ELSE 'NO' END)::citext, (CASE WHEN (v.periodo).mes_fin THEN 'SI' ELSE 'NO' END)::citext,
           (CASE WHEN (v.periodo).bimestre_inicio THEN 'SI' ELSE 'NO' END)::citext, (CASE WHEN (v.periodo).bimestre_fin THEN 'SI' ELSE 'NO' END)::citext,
           d.txt388
      FROM vw_CLS_PERIODO_ v JOIN dbDET46 d ON d.NUM_DOC = v.enc_doc AND d.cve64 = (v.periodo).clave_periodo
     WHERE v.clave_empresa = $1 AND upper(coalesce(d.txt388, '')) <> 'CERRADO'
     ORDER BY 2
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_IMSS_CalculoVariablesImss_(cveempresa citext, regpat citext, bimestre int, ejercicio int,
    fechainicial timestamp, fechafinal timestamp, fechaaplicacion timestamp, baja citext, auseaplica citext, incaaplica citext,
    basedias int DEFAULT 0)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE v_uma float; v_dias float;
BEGIN
    SELECT coalesce(max(p.UMA_DIARIO), 108.57) INTO v_uma FROM dbPARAMS02 p WHERE p.CLAVE_COMPANIA = cveempresa;
    v_dias := (fechafinal::date - fechainicial::date + 1);
    IF coalesce(basedias, 0) = 1 THEN
        SELECT coalesce(sum(d.num48), v_dias) INTO v_dias FROM dbENC46 e JOIN dbDET46 d ON d.NUM_DOC = e.NUM_DOC
         WHERE e.clave_empresa = cveempresa AND d.fha65::date BETWEEN fechainicial::date AND fechafinal::date;
    END IF;
    DELETE FROM dbIMSS_VARIABILIDAD v WHERE v.CLAVE_EMPRESA = cveempresa AND v.EJERCICIO = ejercicio AND v.BIMESTRE = bimestre
       AND NOT v.AFECTADO;
    INSERT INTO dbIMSS_VARIABILIDAD (CLAVE_EMPRESA, EJERCICIO, BIMESTRE, FECHA_APLICACION, CLAVE_TRABAJADOR, nombre_completo,
           sucursal, dessucursal, regpat, numero_afiliacion, fecha_ingreso, tiponomina, tipo_factor, antiguedad, nuevo_factor,
           dias_bimestre, total_ausentismos, total_incapacidades, dias_aplicar, salario_diario, total_variabilidad,
           total_prevision, nuevo_variable, nuevo_integrado, nuevo_infonavit, sueldo_posterior)
    SELECT cveempresa, ejercicio, bimestre, fechaaplicacion, x.cve107, x.nombre, x.cve111, x.txt12, x.txt163, '', x.fha90,
           x.nomina, x.factor_clave, x.anios, x.factor, v_dias, x.aus, x.inca, greatest(v_dias - x.aus - x.inca, 0), x.sd,
           x.variab, 0, x.nvar, least(round((x.sd * x.factor + x.nvar)::numeric, 2), round((25 * v_uma)::numeric, 2)),
           least(round((x.sd * x.factor + x.nvar)::numeric, 2), round((25 * v_uma)::numeric, 2)), x.posterior
      FROM (SELECT t.cve107, trim(coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, '')) AS nombre,
                   t.cve111, s.txt12, s.txt163, t.fha90,
                   (SELECT min(e.cve63) FROM dbENC46 e WHERE e.clave_empresa = t.cve340) AS nomina,
                   coalesce(nullif(t.TIPO_FACTOR, ''), t.cve329) AS factor_clave,
                   (date_part('year', age(fechaaplicacion::date, t.fha90::date)))::int AS anios,
                   coalesce((SELECT p.factor FROM agui_prestacion_(t.cve340, coalesce(nullif(t.TIPO_FACTOR, ''), t.cve329),
                             (date_part('year', age(fechaaplicacion::date, t.fha90::date)))::int) p), nullif(t.num316, 0), 1) AS factor,
                   agui_ausentismos_(t.cve107, fechainicial::date, fechafinal::date, imss_filtro_(auseaplica, ''), '{}') AS aus,
                   agui_ausentismos_(t.cve107, fechainicial::date, fechafinal::date, imss_filtro_(incaaplica, ''), '{}') AS inca,
                   coalesce(t.num65, 0) AS sd,
                   coalesce((SELECT sum((ARRAY[b.Bimestre_1, b.Bimestre_2, b.Bimestre_3, b.Bimestre_4, b.Bimestre_5, b.Bimestre_6])[bimestre])
                               FROM dbTrabAcum_B b JOIN dbIMSS_CONCEPTOS_VARIABLES c ON c.CLAVE_CONCEPTO = b.CLAVE_CONCEPTO
                              WHERE b.CLAVE_TRABAJADOR = t.cve107 AND b.clave_empresa = t.cve340 AND b.ANIO = ejercicio), 0) AS variab,
                   EXISTS (SELECT 1 FROM dbENC89 e JOIN dbDET89 d ON d.CVE_ENC = e.CVE_ENC
                            WHERE e.cve139 = t.cve107 AND d.cve144 = 'M' AND d.fha188 > fechaaplicacion) AS posterior
              FROM imss_trabajadores_(cveempresa, regpat, upper(coalesce(baja, 'NO')) = 'SI') t
              LEFT JOIN dbENC7 s ON s.cve16 = t.cve111 AND s.clave_empresa = t.cve340
             WHERE t.fha90 <= fechafinal) x0
     CROSS JOIN LATERAL (SELECT x0.*, CASE WHEN v_dias - x0.aus - x0.inca > 0
                                           THEN round((x0.variab / (v_dias - x0.aus - x0.inca))::numeric, 2)::float ELSE 0 END AS nvar) x;
END
$f$;

-- Lo calculado del bimestre (NC420010): @MOVIMIENTO 0 todos, 1 los normales, 2 los que tienen un cambio de sueldo
-- posterior a la fecha de aplicación.
CREATE OR REPLACE FUNCTION sp_CLS_IMSS_GetMovimientoBimestre_(ejercicio int, bimestre int, regpat citext, cveempresa citext,
    movimiento int DEFAULT 0)
RETURNS TABLE (CLAVE_TRABAJADOR citext, nombre_completo citext, sucursal citext, dessucursal citext, numero_afiliacion citext,
               fecha_ingreso timestamp, tiponomina citext, tipo_factor citext, antiguedad int, nuevo_factor float,
               dias_bimestre float, total_ausentismos float, total_incapacidades float, dias_aplicar float, salario_diario float,
               total_variabilidad float, total_prevision float, nuevo_variable float, nuevo_integrado float, nuevo_infonavit float)
LANGUAGE sql STABLE AS $f$
    SELECT v.CLAVE_TRABAJADOR, v.nombre_completo, v.sucursal, v.dessucursal, v.numero_afiliacion, v.fecha_ingreso, v.tiponomina,
           v.tipo_factor, v.antiguedad, v.nuevo_factor, v.dias_bimestre, v.total_ausentismos, v.total_incapacidades,
           v.dias_aplicar, v.salario_diario, v.total_variabilidad, v.total_prevision, v.nuevo_variable, v.nuevo_integrado,
           v.nuevo_infonavit
      FROM dbIMSS_VARIABILIDAD v
     WHERE v.CLAVE_EMPRESA = $4 AND v.EJERCICIO = $1 AND v.BIMESTRE = $2 AND NOT v.AFECTADO
       AND (cardinality(imss_filtro_($3, '')) = 0 OR v.regpat = ANY (imss_filtro_($3, '')))
       AND (coalesce($5, 0) = 0 OR ($5 = 1 AND NOT v.sueldo_posterior) OR ($5 = 2 AND v.sueldo_posterior))
     ORDER BY v.CLAVE_TRABAJADOR
$f$;

-- Candado: 'SI' si el bimestre ya se afectó; sueldopos: 'SI' si hay trabajadores con sueldo posterior.
CREATE OR REPLACE FUNCTION sp_CLS_IMSS_GetValidaCandadoBimestrales_(ejercicio int, bimestre int, regpat citext, cveempresa citext)
RETURNS TABLE (candado citext)
LANGUAGE sql STABLE AS $f$
    SELECT (CASE WHEN EXISTS (SELECT 1 FROM dbIMSS_VARIABILIDAD v WHERE v.CLAVE_EMPRESA = $4 AND v.EJERCICIO = $1
                                 AND v.BIMESTRE = $2 AND v.AFECTADO) THEN 'SI' ELSE 'NO' END)::citext
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_IMSS_GetValidaSueldoPosteriorBimestral_(ejercicio int, bimestre int, regpat citext, cveempresa citext)
RETURNS TABLE (sueldopos citext)
LANGUAGE sql STABLE AS $f$
    SELECT (CASE WHEN EXISTS (SELECT 1 FROM dbIMSS_VARIABILIDAD v WHERE v.CLAVE_EMPRESA = $4 AND v.EJERCICIO = $1
                                 AND v.BIMESTRE = $2 AND NOT v.AFECTADO AND v.sueldo_posterior) THEN 'SI' ELSE 'NO' END)::citext
$f$;

-- Afecta lo calculado y no afectado de la empresa (salvo quien tiene sueldo posterior): movimiento de salario en la
-- fecha de aplicación con el nuevo variable, integrado e Infonavit.
CREATE OR REPLACE FUNCTION sp_CLS_IMSS_AfectaVariablesImss_(cveempresa citext)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE r record;
BEGIN
    FOR r IN SELECT * FROM dbIMSS_VARIABILIDAD v WHERE v.CLAVE_EMPRESA = cveempresa AND NOT v.AFECTADO AND NOT v.sueldo_posterior LOOP
        PERFORM imss_movimiento_(r.CLAVE_TRABAJADOR, cveempresa, r.FECHA_APLICACION, 'CV', r.salario_diario, r.nuevo_variable,
                                 r.nuevo_integrado, r.nuevo_infonavit);
        UPDATE dbIMSS_VARIABILIDAD SET AFECTADO = true WHERE dbIMSS_VARIABILIDAD.ID = r.ID;
    END LOOP;
END
$f$;

-- Variabilidad afectada (consulta, NC440020).
CREATE OR REPLACE FUNCTION sp_CLS_IMSS_ConsultaVariablesImss_(cveempresa citext, regpat citext, bimestre int, ejercicio int)
RETURNS TABLE (CLAVE_TRABAJADOR citext, nombre_completo citext, sucursal citext, dessucursal citext, numero_afiliacion citext,
               fecha_ingreso timestamp, tipo_factor citext, antiguedad int, nuevo_factor float, total_ausentismos float,
               total_incapacidades float, dias_aplicar float, salario_diario float, total_variabilidad float,
               total_prevision float, nuevo_variable float, nuevo_integrado float, nuevo_infonavit float)
LANGUAGE sql STABLE AS $f$
    SELECT v.CLAVE_TRABAJADOR, v.nombre_completo, v.sucursal, v.dessucursal, v.numero_afiliacion, v.fecha_ingreso, v.tipo_factor,
           v.antiguedad, v.nuevo_factor, v.total_ausentismos, v.total_incapacidades, v.dias_aplicar, v.salario_diario,
           v.total_variabilidad, v.total_prevision, v.nuevo_variable, v.nuevo_integrado, v.nuevo_infonavit
      FROM dbIMSS_VARIABILIDAD v
     WHERE v.CLAVE_EMPRESA = $1 AND v.EJERCICIO = $4 AND v.BIMESTRE = $3 AND v.AFECTADO
       AND (cardinality(imss_filtro_($2, '')) = 0 OR v.regpat = ANY (imss_filtro_($2, '')))
     ORDER BY v.CLAVE_TRABAJADOR
$f$;

-- Conceptos variables del trabajador en el bimestre (NC430010).
CREATE OR REPLACE FUNCTION sp_CLS_IMSS_GetDetalleBimestralByTrabajador_(cvetrabajador citext, bimestre int, ejercicio int)
RETURNS TABLE (CLAVE_CONCEPTO citext, descripcion citext, total float)
LANGUAGE sql STABLE AS $f$
    SELECT b.CLAVE_CONCEPTO, max(c.txt79)::citext,
           sum((ARRAY[b.Bimestre_1, b.Bimestre_2, b.Bimestre_3, b.Bimestre_4, b.Bimestre_5, b.Bimestre_6])[$2])::float
      FROM dbTrabAcum_B b JOIN dbIMSS_CONCEPTOS_VARIABLES v ON v.CLAVE_CONCEPTO = b.CLAVE_CONCEPTO
      LEFT JOIN dbENC49 c ON c.cve93 = b.CLAVE_CONCEPTO
     WHERE b.CLAVE_TRABAJADOR = $1 AND b.ANIO = $3
     GROUP BY b.CLAVE_CONCEPTO ORDER BY 1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_IMSS_GetConceptosVariables_()
RETURNS TABLE (clave_concepto citext, descripcion citext)
LANGUAGE sql STABLE AS $f$
    SELECT v.CLAVE_CONCEPTO, coalesce(c.txt79, v.CLAVE_CONCEPTO)::citext FROM dbIMSS_CONCEPTOS_VARIABLES v
      LEFT JOIN dbENC49 c ON c.cve93 = v.CLAVE_CONCEPTO ORDER BY 1
$f$;

-- Hoja de validación de la variabilidad (NC420010 -> Excel): @OPCION 1 la vacía, 2 registra un concepto (columna),
-- 3 la llena con lo que aportó cada concepto a cada trabajador del último cálculo; ValidacionVariable la devuelve con
-- un renglón por trabajador y una columna por concepto (@COLUMNAS "('10','19')").
CREATE TABLE IF NOT EXISTS dbIMSS_VALIDACION (
    CLAVE_TRABAJADOR citext NOT NULL DEFAULT '',
    CLAVE_CONCEPTO   citext NOT NULL,
    DESCRIPCION      citext NULL,
    IMPORTE          float NOT NULL DEFAULT 0
);

CREATE OR REPLACE FUNCTION sp_CLS_IMSS_CreaTablaTemporal_(opcion int, cveconcepto citext, descripcion citext)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
BEGIN
    IF opcion = 1 THEN
        DELETE FROM dbIMSS_VALIDACION;
    ELSIF opcion = 2 THEN
        INSERT INTO dbIMSS_VALIDACION (CLAVE_CONCEPTO, DESCRIPCION) VALUES (cveconcepto, descripcion);
    ELSE
        INSERT INTO dbIMSS_VALIDACION (CLAVE_TRABAJADOR, CLAVE_CONCEPTO, DESCRIPCION, IMPORTE)
        SELECT v.CLAVE_TRABAJADOR, k.CLAVE_CONCEPTO, k.DESCRIPCION,
               coalesce((SELECT sum((ARRAY[b.Bimestre_1, b.Bimestre_2, b.Bimestre_3, b.Bimestre_4, b.Bimestre_5, b.Bimestre_6])[v.BIMESTRE])
                           FROM dbTrabAcum_B b WHERE b.CLAVE_TRABAJADOR = v.CLAVE_TRABAJADOR AND b.clave_empresa = v.CLAVE_EMPRESA
                            AND b.ANIO = v.EJERCICIO AND b.CLAVE_CONCEPTO = k.CLAVE_CONCEPTO), 0)
          FROM (SELECT DISTINCT ON (x.CLAVE_TRABAJADOR) x.* FROM dbIMSS_VARIABILIDAD x ORDER BY x.CLAVE_TRABAJADOR, x.ID DESC) v
         CROSS JOIN (SELECT DISTINCT y.CLAVE_CONCEPTO, y.DESCRIPCION FROM dbIMSS_VALIDACION y WHERE y.CLAVE_TRABAJADOR = '') k;
    END IF;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_IMSS_ValidacionVariable_(columnas citext, columnaspivot citext, cveempresa citext)
RETURNS SETOF refcursor
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE c refcursor := 'validacion'; v_cols text := '';
BEGIN
    SELECT coalesce(string_agg(format(', sum(x.IMPORTE) FILTER (WHERE x.CLAVE_CONCEPTO = %L) AS %I', k, 'C_' || k), '' ORDER BY k), '')
      INTO v_cols FROM unnest(calc_claves_filtro(columnas)) k;
    OPEN c FOR EXECUTE 'SELECT v.CLAVE_TRABAJADOR, v.nombre_completo, v.salario_diario, v.dias_aplicar, v.total_variabilidad, '
        || 'v.nuevo_variable, v.nuevo_integrado' || v_cols
        || ' FROM (SELECT DISTINCT ON (z.CLAVE_TRABAJADOR) z.* FROM dbIMSS_VARIABILIDAD z WHERE z.CLAVE_EMPRESA = $1'
        || ' ORDER BY z.CLAVE_TRABAJADOR, z.ID DESC) v LEFT JOIN dbIMSS_VALIDACION x ON x.CLAVE_TRABAJADOR = v.CLAVE_TRABAJADOR'
        || ' GROUP BY v.CLAVE_TRABAJADOR, v.nombre_completo, v.salario_diario, v.dias_aplicar, v.total_variabilidad,'
        || ' v.nuevo_variable, v.nuevo_integrado ORDER BY 1' USING cveempresa;
    RETURN NEXT c;
END
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Recálculo del salario integrado (clave 55: NC550010 -> NC550011): factor del tipo de integración a la antigüedad
-- del día de cálculo; SDI nuevo = sueldo diario x factor + variable actual. AFECTADO 'Revisar' si no cambia nada que
-- afectar (mismo SDI), 'Pendiente' si cambia; al afectar, 'Afectado'.
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbIMSS_SDI (
    ID               serial PRIMARY KEY,
    CLAVE_EMPRESA    citext NOT NULL,
    FECHA_APLICACION timestamp NULL,
    CLAVE_TRABAJADOR citext NOT NULL,
    Nombre           citext NULL,
    fecha_ingreso    timestamp NULL,
    ANTIGUEDAD       int NOT NULL DEFAULT 0,
    TIPO             citext NULL,
    FACTOR           float NOT NULL DEFAULT 0,
    SUELDO_DIARIO    float NOT NULL DEFAULT 0,
    VARIABLE         float NOT NULL DEFAULT 0,
    SDI_ACTUAL       float NOT NULL DEFAULT 0,
    SDI_NUEVO        float NOT NULL DEFAULT 0,
    AFECTADO         citext NOT NULL DEFAULT 'Pendiente'
);

CREATE OR REPLACE FUNCTION sp_CLS_IMSS_CalculaSDI_(cveempresa citext, regpat citext, tipotrabajador citext,
    fechaaplicacion timestamp, fechadia timestamp)
RETURNS TABLE (CLAVE_TRABAJADOR citext, Nombre citext, fecha_ingreso timestamp, ANTIGUEDAD int, TIPO citext, FACTOR float,
               SUELDO_DIARIO float, VARIABLE float, SDI_ACTUAL float, SDI_NUEVO float, AFECTADO citext)
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
BEGIN
    DELETE FROM dbIMSS_SDI s WHERE s.CLAVE_EMPRESA = cveempresa AND s.AFECTADO <> 'Afectado';
    INSERT INTO dbIMSS_SDI (CLAVE_EMPRESA, FECHA_APLICACION, CLAVE_TRABAJADOR, Nombre, fecha_ingreso, ANTIGUEDAD, TIPO, FACTOR,
           SUELDO_DIARIO, VARIABLE, SDI_ACTUAL, SDI_NUEVO, AFECTADO)
    SELECT cveempresa, fechaaplicacion, x.cve107, x.nombre, x.fha90, x.anios, x.tipo, x.factor, x.sd, x.var, x.sdi,
           round((x.sd * x.factor + x.var)::numeric, 2),
           (CASE WHEN round((x.sd * x.factor + x.var)::numeric, 2) = round(x.sdi::numeric, 2) THEN 'Revisar' ELSE 'Pendiente' END)
      FROM (SELECT t.cve107, trim(coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, '')) AS nombre,
                   t.fha90, (date_part('year', age(fechadia::date, t.fha90::date)))::int AS anios,
                   coalesce(nullif(t.TIPO_FACTOR, ''), t.cve329) AS tipo,
                   coalesce((SELECT p.factor FROM agui_prestacion_(t.cve340, coalesce(nullif(t.TIPO_FACTOR, ''), t.cve329),
                             (date_part('year', age(fechadia::date, t.fha90::date)))::int) p), 0) AS factor,
                   coalesce(t.num65, 0) AS sd, coalesce(t.num66, 0) AS var, coalesce(t.num67, 0) AS sdi
              FROM imss_trabajadores_(cveempresa, regpat, false) t) x
     WHERE cardinality(calc_claves_filtro(tipotrabajador)) = 0 OR x.tipo = ANY (calc_claves_filtro(tipotrabajador));
    RETURN QUERY SELECT s.CLAVE_TRABAJADOR, s.Nombre, s.fecha_ingreso, s.ANTIGUEDAD, s.TIPO, s.FACTOR, s.SUELDO_DIARIO, s.VARIABLE,
                        s.SDI_ACTUAL, s.SDI_NUEVO, s.AFECTADO
                   FROM dbIMSS_SDI s WHERE s.CLAVE_EMPRESA = cveempresa AND s.AFECTADO <> 'Afectado' ORDER BY 1;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_IMSS_AfectaSalarioIntegrado_(cveempresa citext, fechaaplicacion timestamp)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE r record;
BEGIN
    FOR r IN SELECT * FROM dbIMSS_SDI s WHERE s.CLAVE_EMPRESA = cveempresa AND s.AFECTADO = 'Pendiente' AND s.FACTOR > 0 LOOP
        PERFORM imss_movimiento_(r.CLAVE_TRABAJADOR, cveempresa, fechaaplicacion, 'MS', r.SUELDO_DIARIO, r.VARIABLE, r.SDI_NUEVO, r.SDI_NUEVO);
        UPDATE dbIMSS_SDI SET AFECTADO = 'Afectado' WHERE dbIMSS_SDI.ID = r.ID;
    END LOOP;
END
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Aumento masivo (clave 50: NC500010 -> NC510011): por porcentaje, por monto o al salario mínimo (sin porcentaje ni
-- monto) a los trabajadores del prefiltro (@CADENA "CLAVE_COMPANIA in (...) AND CLAVE_DEPTO in (...)...",
-- @SUCCADENA "CLAVE_SUCURSAL in (...)"). ERROR 1 si el nuevo sueldo no es mayor que el actual.
-- ---------------------------------------------------------------------------------------------------------
CREATE TABLE IF NOT EXISTS dbIMSS_AUMENTOS (
    ID                          serial PRIMARY KEY,
    CLAVE_EMPRESA               citext NOT NULL,
    FECHA_APLICACION            timestamp NULL,
    CLAVE_TRABAJADOR            citext NOT NULL,
    nombre_completo             citext NULL,
    afiliacion                  citext NULL,
    fecha_ingreso               timestamp NULL,
    Antiguedad                  int NOT NULL DEFAULT 0,
    Zona                        citext NULL,
    salario_diario              float NOT NULL DEFAULT 0,
    Porcentaje                  float NOT NULL DEFAULT 0,
    Importe                     float NOT NULL DEFAULT 0,
    Incremento                  float NOT NULL DEFAULT 0,
    Nuevo_Salario_Diario        float NOT NULL DEFAULT 0,
    factor                      citext NULL,
    factor_integracion          float NOT NULL DEFAULT 0,
    salario_variable            float NOT NULL DEFAULT 0,
    variable                    float NOT NULL DEFAULT 0,
    salario_integrado           float NOT NULL DEFAULT 0,
    Nuevo_Salario_Integrado     float NOT NULL DEFAULT 0,
    Salario_Diario_Destopado    float NOT NULL DEFAULT 0,
    Topado                      citext NULL,
    salario_diario_infonavit    float NOT NULL DEFAULT 0,
    Salario_Integrado_Infonavit float NOT NULL DEFAULT 0,
    ERROR                       int NOT NULL DEFAULT 0,
    AFECTADO                    boolean NOT NULL DEFAULT false
);

CREATE OR REPLACE FUNCTION sp_CLS_IMSS_CalculaAumentoSueldos_(cveempresa citext, cadena citext, succadena citext,
    porcentaje float, monto float, fechaaplicacion timestamp)
RETURNS TABLE (CLAVE_TRABAJADOR citext, nombre_completo citext, afiliacion citext, fecha_ingreso timestamp, Antiguedad int,
               Zona citext, salario_diario float, "Porcentaje" float, Importe float, Incremento float, Nuevo_Salario_Diario float,
               factor citext, factor_integracion float, salario_variable float, variable float, salario_integrado float,
               Nuevo_Salario_Integrado float, Salario_Diario_Destopado float, Topado citext, salario_diario_infonavit float,
               Salario_Integrado_Infonavit float, ERROR int)
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE v_uma float; v_minimo float;
BEGIN
    SELECT coalesce(max(p.UMA_DIARIO), 108.57), coalesce(max(p.minimo_df), 248.93) INTO v_uma, v_minimo
      FROM dbPARAMS02 p WHERE p.CLAVE_COMPANIA = cveempresa;
    DELETE FROM dbIMSS_AUMENTOS a WHERE a.CLAVE_EMPRESA = cveempresa AND NOT a.AFECTADO;
    INSERT INTO dbIMSS_AUMENTOS (CLAVE_EMPRESA, FECHA_APLICACION, CLAVE_TRABAJADOR, nombre_completo, afiliacion, fecha_ingreso,
           Antiguedad, Zona, salario_diario, Porcentaje, Importe, Incremento, Nuevo_Salario_Diario, factor, factor_integracion,
           salario_variable, variable, salario_integrado, Nuevo_Salario_Integrado, Salario_Diario_Destopado, Topado,
           salario_diario_infonavit, Salario_Integrado_Infonavit, ERROR)
    SELECT cveempresa, fechaaplicacion, x.cve107, x.nombre, '', x.fha90, x.anios, 'A', x.sd, coalesce(porcentaje, 0),
           coalesce(monto, 0), x.nuevo - x.sd, x.nuevo, x.tipo, x.fi, x.var, x.var, x.sdi,
           least(round((x.nuevo * x.fi + x.var)::numeric, 2), round((25 * v_uma)::numeric, 2)),
           round((x.nuevo * x.fi + x.var)::numeric, 2),
           (CASE WHEN x.nuevo * x.fi + x.var > 25 * v_uma THEN 'SI' ELSE 'NO' END), x.nuevo,
           least(round((x.nuevo * x.fi + x.var)::numeric, 2), round((25 * v_uma)::numeric, 2)),
           (CASE WHEN x.nuevo > x.sd THEN 0 ELSE 1 END)
      FROM (SELECT t.cve107, trim(coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, '')) AS nombre,
                   t.fha90, (date_part('year', age(fechaaplicacion::date, t.fha90::date)))::int AS anios,
                   coalesce(nullif(t.TIPO_FACTOR, ''), t.cve329) AS tipo, coalesce(nullif(t.num316, 0), 1) AS fi,
                   coalesce(t.num65, 0) AS sd, coalesce(t.num66, 0) AS var, coalesce(t.num67, 0) AS sdi,
                   round((CASE WHEN coalesce(porcentaje, 0) <> 0 THEN coalesce(t.num65, 0) * (1 + porcentaje / 100)
                               WHEN coalesce(monto, 0) <> 0 THEN coalesce(t.num65, 0) + monto
                               ELSE greatest(coalesce(t.num65, 0), v_minimo) END)::numeric, 2)::float AS nuevo
              FROM dbENC77 t
             WHERE t.NUM_DOC > 0 AND t.cve340 = cveempresa AND upper(coalesce(t.cve343, 'NO')) = 'SI'
               AND (cardinality(imss_filtro_(cadena, 'CLAVE_COMPANIA')) = 0 OR t.cve340 = ANY (imss_filtro_(cadena, 'CLAVE_COMPANIA')))
               AND (cardinality(imss_filtro_(cadena, 'CLAVE_DEPTO')) = 0 OR t.cve109 = ANY (imss_filtro_(cadena, 'CLAVE_DEPTO')))
               AND (cardinality(imss_filtro_(cadena, 'CLAVE_PUESTO')) = 0 OR t.cve110 = ANY (imss_filtro_(cadena, 'CLAVE_PUESTO')))
               AND (cardinality(imss_filtro_(cadena, 'CLAVE_FACTOR')) = 0
                    OR coalesce(nullif(t.TIPO_FACTOR, ''), t.cve329) = ANY (imss_filtro_(cadena, 'CLAVE_FACTOR')))
               AND (cardinality(imss_filtro_(succadena, 'CLAVE_SUCURSAL')) = 0 OR t.cve111 = ANY (imss_filtro_(succadena, 'CLAVE_SUCURSAL')))) x;
    RETURN QUERY SELECT a.CLAVE_TRABAJADOR, a.nombre_completo, a.afiliacion, a.fecha_ingreso, a.Antiguedad, a.Zona, a.salario_diario,
                        a.Porcentaje, a.Importe, a.Incremento, a.Nuevo_Salario_Diario, a.factor, a.factor_integracion,
                        a.salario_variable, a.variable, a.salario_integrado, a.Nuevo_Salario_Integrado, a.Salario_Diario_Destopado,
                        a.Topado, a.salario_diario_infonavit, a.Salario_Integrado_Infonavit, a.ERROR
                   FROM dbIMSS_AUMENTOS a WHERE a.CLAVE_EMPRESA = cveempresa AND NOT a.AFECTADO ORDER BY 1;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_IMSS_ValidaErroresIncrementos_(cveempresa citext, fechaaplicacion timestamp)
RETURNS TABLE (ERROR int)
LANGUAGE sql STABLE AS $f$
    SELECT count(*)::int FROM dbIMSS_AUMENTOS a WHERE a.CLAVE_EMPRESA = $1 AND NOT a.AFECTADO AND a.ERROR <> 0
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_IMSS_AfectaAumentoSueldos_(cveempresa citext, fechaaplicacion timestamp)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE r record;
BEGIN
    FOR r IN SELECT * FROM dbIMSS_AUMENTOS a WHERE a.CLAVE_EMPRESA = cveempresa AND NOT a.AFECTADO AND a.ERROR = 0 LOOP
        PERFORM imss_movimiento_(r.CLAVE_TRABAJADOR, cveempresa, coalesce(fechaaplicacion, r.FECHA_APLICACION), 'AM',
                                 r.Nuevo_Salario_Diario, r.variable, r.Nuevo_Salario_Integrado, r.Salario_Integrado_Infonavit);
        UPDATE dbIMSS_AUMENTOS SET AFECTADO = true WHERE dbIMSS_AUMENTOS.ID = r.ID;
    END LOOP;
END
$f$;

-- Borrado de los movimientos de sueldo de una fecha (clave 52, NC520010): @MOVIMIENTO 0 los de aumento masivo, 1 los del
-- cálculo de variables, 2 los de recálculo de SDI; cada trabajador vuelve a los salarios de su movimiento anterior.
CREATE OR REPLACE FUNCTION sp_CLS_IMSS_BorraMovimientos_(cveempresa citext, fechaaplicacion timestamp, movimiento int)
RETURNS void
LANGUAGE plpgsql AS $f$
#variable_conflict use_variable
DECLARE v_origen citext := (ARRAY['AM', 'CV', 'MS'])[coalesce(movimiento, 0) + 1]; r record;
BEGIN
    FOR r IN DELETE FROM dbDET89 d USING dbENC89 e
              WHERE d.CVE_ENC = e.CVE_ENC AND e.clave_empresa = cveempresa AND d.fha188::date = fechaaplicacion::date
                AND d.cve144 = 'M' AND d.cve145 = v_origen
          RETURNING e.cve139 AS trabajador LOOP
        UPDATE dbENC77 t SET num65 = u.num102, num66 = u.num103, num67 = u.num104, num273 = u.num272
          FROM (SELECT d.num102, d.num103, d.num104, d.num272 FROM dbENC89 e JOIN dbDET89 d ON d.CVE_ENC = e.CVE_ENC
                 WHERE e.cve139 = r.trabajador AND e.clave_empresa = cveempresa AND d.cve144 IN ('A', 'M', 'R')
                 ORDER BY d.fha188 DESC, d.idDet DESC LIMIT 1) u
         WHERE t.cve107 = r.trabajador AND t.cve340 = cveempresa;
    END LOOP;
    IF v_origen = 'CV' THEN
        UPDATE dbIMSS_VARIABILIDAD v SET AFECTADO = false WHERE v.CLAVE_EMPRESA = cveempresa AND v.FECHA_APLICACION::date = fechaaplicacion::date;
    END IF;
END
$f$;

-- Trabajadores acreditados (clave 53, NC540010): los vigentes entre las fechas (la base no guarda créditos Infonavit)
-- con su salario integrado, días vigentes, ausentismos (F) e incapacidades (I) del periodo y las cuotas (retiro 2 %,
-- cesantía y vejez patronal 3.150 % y obrera 1.125 %, aportación Infonavit 5 %) sobre SDI x días cotizados.
CREATE OR REPLACE FUNCTION sp_CLS_IMSS_CalculoTrabajadoresAcreditados_(fechainicial timestamp, fechafinal timestamp)
RETURNS TABLE (CLAVE_TRABAJADOR citext, nombre_completo citext, afiliacion citext, fecha_movimiento timestamp,
               salario_integrado float, dias_vigente float, dias_ausentismo float, dias_incapacidad float, retiro_Patron float,
               cesentia_VejezPatron float, cesentia_VejezObrero float, aportacion_InfonavitPatron float)
LANGUAGE sql STABLE AS $f$
    SELECT x.cve107, x.nombre, '', x.fmov, x.sdi, x.dias, x.aus, x.inca,
           round((x.sdi * (x.dias - x.aus - x.inca) * 0.02)::numeric, 2)::float,
           round((x.sdi * (x.dias - x.aus - x.inca) * 0.0315)::numeric, 2)::float,
           round((x.sdi * (x.dias - x.aus - x.inca) * 0.01125)::numeric, 2)::float,
           round((x.sdi * (x.dias - x.aus - x.inca) * 0.05)::numeric, 2)::float
      FROM (SELECT t.cve107, trim(coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, '')) AS nombre,
                   (SELECT max(d.fha188) FROM dbENC89 e JOIN dbDET89 d ON d.CVE_ENC = e.CVE_ENC
                     WHERE e.cve139 = t.cve107 AND d.fha188 <= $2) AS fmov,
                   coalesce(t.num67, 0) AS sdi,
                   (least($2::date, coalesce(t.fha578::date, $2::date)) - greatest($1::date, t.fha90::date) + 1)::float AS dias,
                   agui_ausentismos_(t.cve107, $1::date, $2::date, '{F}', '{}') AS aus,
                   agui_ausentismos_(t.cve107, $1::date, $2::date, '{I}', '{}') AS inca
              FROM dbENC77 t
             WHERE t.NUM_DOC > 0 AND t.fha90 <= $2 AND (t.fha578 IS NULL OR t.fha578 >= $1)) x
     WHERE x.dias > 0
     ORDER BY 1
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Datos iniciales (entrada de prueba): el registro patronal de la sucursal MTY de la empresa 001 (zona A, prima de
-- riesgo 0.54355 %).
-- ---------------------------------------------------------------------------------------------------------
INSERT INTO dbENC128 (CVE_ENC, NUM_DOC, FHA_ALTA, USUARIO, cve13, cve14, num156)
VALUES (1, 1, '2026-01-01', 'ADMIN', 'Y1234567101', 'A', 0.54355) ON CONFLICT DO NOTHING;
UPDATE dbENC7 SET txt163 = 'Y1234567101' WHERE cve16 = 'MTY' AND clave_empresa = '001' AND coalesce(txt163, '') = '';
