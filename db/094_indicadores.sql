-- Lo que pide a la base del sistema (esquema espirit) INDICADORES (028): CLS_INDICADORES.Get_INDI_DatosRecursosHumanos_
-- (ningún programa de la suite la llama; ver README).
--
--   sp_INDI_GetDatosRecursosHumanos_(@CVEEMPRESA, @FILTROSUCURSAL, @FILTROTIPOTRAB, @FILTROAGRUPA, @FILTRONOMINA,
--       @FILTROACTIVO, @FECHA_I, @FECHA_F): indicadores de personal de la empresa en el rango, un renglón por grupo.
--       Los filtros son texto como el que arman las pantallas de la suite (" AND (t.cve111 IN ('MTY'))"): de cada uno se
--       toma la lista de claves entre comillas (calc_claves_filtro de 080); una lista vacía no filtra. Sucursal cve111,
--       tipo de trabajador cve329 / TIPO_FACTOR, tipo de nómina: la empresa debe tener alguno (dbENC46), activo 'SI' / 'NO'
--       (cve343). @FILTROAGRUPA nombra el grupo: Sucursal, Departamento, Puesto, Centro Costo, Tipo Trabajador; otro
--       valor agrupa por empresa.
--       Por grupo: plantilla al inicio (ingreso antes de @FECHA_I y sin baja antes), altas y bajas del rango (fha90 /
--       fha578), plantilla al final, rotación = bajas / plantilla promedio x 100, días de ausentismo del rango
--       (dbENC97/dbDET97) y su % sobre los días-plantilla del rango, antigüedad (años) y sueldo diario promedio de la
--       plantilla final.
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

CREATE OR REPLACE FUNCTION sp_INDI_GetDatosRecursosHumanos_(cveempresa citext, filtrosucursal citext, filtrotipotrab citext,
    filtroagrupa citext, filtronomina citext, filtroactivo citext, fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (AGRUPADOR citext, PLANTILLA_INICIAL int, ALTAS int, BAJAS int, PLANTILLA_FINAL int, ROTACION float,
               DIAS_AUSENTISMO float, PORC_AUSENTISMO float, ANTIGUEDAD_PROMEDIO float, SUELDO_PROMEDIO float)
LANGUAGE sql STABLE AS $f$
    WITH t AS (
        SELECT (CASE WHEN upper($4) LIKE '%SUC%' THEN w.cve111
                     WHEN upper($4) LIKE '%DEP%' THEN w.cve109
                     WHEN upper($4) LIKE '%PUES%' THEN w.cve110
                     WHEN upper($4) LIKE '%CENTRO%' THEN w.cve342
                     WHEN upper($4) LIKE '%TIPO%' THEN coalesce(nullif(w.TIPO_FACTOR, ''), w.cve329)
                     ELSE w.cve340 END)::citext AS grupo,
               w.cve107, w.fha90::date AS alta, w.fha578::date AS baja, coalesce(w.num65, 0) AS sd
          FROM dbENC77 w
         WHERE w.NUM_DOC > 0 AND w.cve340 = $1
           AND (cardinality(calc_claves_filtro($2)) = 0 OR w.cve111 = ANY (calc_claves_filtro($2)))
           AND (cardinality(calc_claves_filtro($3)) = 0 OR w.cve329 = ANY (calc_claves_filtro($3))
                OR w.TIPO_FACTOR = ANY (calc_claves_filtro($3)))
           AND (cardinality(calc_claves_filtro($5)) = 0
                OR EXISTS (SELECT 1 FROM dbENC46 n WHERE n.clave_empresa = $1 AND n.cve63 = ANY (calc_claves_filtro($5))))
           AND (coalesce(nullif(coalesce((calc_claves_filtro($6))[1], trim($6)), ''), 'TODOS') NOT IN ('SI', 'NO')
                OR upper(coalesce(w.cve343, 'NO')) = coalesce((calc_claves_filtro($6))[1], trim($6)))),
    g AS (
        SELECT t.grupo,
               count(*) FILTER (WHERE t.alta < $7::date AND (t.baja IS NULL OR t.baja >= $7::date))::int AS ini,
               count(*) FILTER (WHERE t.alta BETWEEN $7::date AND $8::date)::int AS altas,
               count(*) FILTER (WHERE t.baja BETWEEN $7::date AND $8::date)::int AS bajas,
               count(*) FILTER (WHERE t.alta <= $8::date AND (t.baja IS NULL OR t.baja > $8::date))::int AS fin,
               coalesce(sum((SELECT sum(coalesce(d.num106, 1)) FROM dbENC97 a JOIN dbDET97 d ON d.NUM_DOC = a.NUM_DOC
                              WHERE a.cve146 = t.cve107 AND d.fha194::date BETWEEN $7::date AND $8::date)), 0)::float AS aus,
               avg(date_part('year', age($8::date, t.alta))) FILTER (WHERE t.alta <= $8::date AND (t.baja IS NULL OR t.baja > $8::date)) AS ant,
               avg(t.sd) FILTER (WHERE t.alta <= $8::date AND (t.baja IS NULL OR t.baja > $8::date)) AS sd
          FROM t GROUP BY t.grupo)
    SELECT g.grupo, g.ini, g.altas, g.bajas, g.fin,
           coalesce(round((g.bajas * 100.0 / nullif((g.ini + g.fin) / 2.0, 0))::numeric, 2), 0)::float,
           g.aus,
           coalesce(round((g.aus * 100.0 / nullif((g.ini + g.fin) / 2.0 * ($8::date - $7::date + 1), 0))::numeric, 2), 0)::float,
           coalesce(round(g.ant::numeric, 2), 0)::float, coalesce(round(g.sd::numeric, 2), 0)::float
      FROM g ORDER BY g.grupo
$f$;
