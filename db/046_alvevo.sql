-- Calendarios de nómina de ALVEVO (006: clave 45 NC450010/NC460011 genera, clave 47 NC470010 consulta y edita), por
-- su CLS_CALENDARIOS en la base del sistema (esquema espirit). Generar (sp_CAP_GenerarCalendariosNomina_) y aplicar
-- (sp_CAP_InsertCalendariosNomina_) son los de CAPTURAS en db/033_capturas_pantallas.sql; ALVEVO no manda empresa
-- ni usuario: aplica a la nómina de ese tipo (la primera empresa que la tenga) lo propuesto con usuario vacío.
-- Aquí, la lista y el cambio de un periodo, sobre los periodos de la nómina (dbDET46 por NUM_DOC de dbENC46) y sus
-- parámetros (dbENC45, por dbDET46.num49):
--   sp_CAP_GetCalendariosNomina_()   CVE_TIPONOMINA, DESCRIPCION, FI/FF_PERIODONOMINA, NAPP (clave del periodo),
--       PERIODOACTUAL (número del periodo en su mes), PERIODOSXMES, FIN_PERIODO (fin de mes SI/NO), DIAS
--   sp_CAP_UpdateCalendariosNomina_(@TipoNomina, @NAPP, @FechaInicial, @FechaFinal, @PeriodoActual, @Periodosmes,
--       @FinPeriodo, @DiasporPeriodo)   cambia el periodo NAPP de las nóminas de ese tipo; un periodo que no existe
--       es un error
SET search_path = espirit, compat, public;

CREATE OR REPLACE FUNCTION sp_CAP_GetCalendariosNomina_()
RETURNS TABLE (cve_tiponomina citext, descripcion citext, fi_periodonomina timestamp, ff_periodonomina timestamp,
    napp citext, periodoactual int, periodosxmes int, fin_periodo citext, dias int)
LANGUAGE sql STABLE AS $f$
    SELECT e.cve63, COALESCE(e.txt60, ''), d.fha64, d.fha65, d.cve64, COALESCE(d.num280, 0)::int,
           COALESCE(d.num281, 0)::int, COALESCE(p.cve66, 'NO'), COALESCE(d.num48, 0)::int
      FROM dbENC46 e JOIN dbDET46 d ON d.NUM_DOC = e.NUM_DOC
      LEFT JOIN dbENC45 p ON p.CVE_ENC = d.num49
     ORDER BY e.cve63, d.cve64, e.clave_empresa
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateCalendariosNomina_(tiponomina int, napp citext, fechainicial timestamp,
    fechafinal timestamp, periodoactual int, periodosmes int, finperiodo citext, diasporperiodo int)
RETURNS void
LANGUAGE plpgsql AS $f$
BEGIN
    IF fechafinal < fechainicial THEN
        RAISE EXCEPTION 'La fecha final del periodo % es anterior a la inicial', napp;
    END IF;
    UPDATE dbDET46 d SET fha64 = fechainicial, fha65 = fechafinal, fha538 = fechainicial, fha539 = fechafinal,
           num280 = periodoactual, num281 = periodosmes, num48 = diasporperiodo, FHA_CAMBIO = now()
      FROM dbENC46 e
     WHERE d.NUM_DOC = e.NUM_DOC AND e.cve63 = tiponomina::text AND d.cve64 = napp;
    IF NOT FOUND THEN
        RAISE EXCEPTION 'No existe el periodo % de la nómina %', napp, tiponomina;
    END IF;
    UPDATE dbENC45 p SET cve66 = finperiodo, FHA_CAMBIO = now()
      FROM dbDET46 d JOIN dbENC46 e ON e.NUM_DOC = d.NUM_DOC
     WHERE p.CVE_ENC = d.num49 AND e.cve63 = tiponomina::text AND d.cve64 = napp;
END
$f$;
