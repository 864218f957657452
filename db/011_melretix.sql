-- Lo que MELRETIX (011, Declaración Anual ND950010, clave 95) lee y escribe en la base del sistema (esquema espirit):
--   sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresa_(@CVEEMPRESA)      ejercicios con acumulados anuales (también
--                                                                         041 CLS_CONTABILIDAD.GetEjerciciosAcumuladosEmpresa)
--   sp_CLS_DECLARACION_GetTrabajadoresAcumuladosEmp_(@ANIO, @CVEEMPRESA) trabajadores con acumulado anual en el ejercicio
--   sp_CLS_DECLARACION_GetDatosFijos_(@CLAVE_EMPRESA)                    razón social y representante de la empresa
--   sp_CLS_DECLARACION_ActualizaDatosFijos_(@RAZON, @RFC_RS, @CURP_RS, @REPRESENTANTE, @RFC_RL, @CURP_RL, @CLAVE_EMPRESA)
--   sp_CLS_DECLARACION_CreaTablaTrabajadores_(@operacion, @clave_trabajador) la selección de la declaración:
--                                                                         'C' la vacía, 'I' agrega un trabajador
--   sp_CLS_DECLARACION_ValidaNegativosMelretix2011_(@CVEEMPRESA)         errores 'S' si un trabajador seleccionado tiene
--                                                                         un acumulado anual negativo, si no 'N'
--   sp_CLS_CATALOGOS_GetCatalogoEstados_()                               entidades federativas (014 CLS_CATALOGOS)
-- Los acumulados son los de dbTrabAcum_A (db/031_capturas.sql). Las entidades llevan la clave del catálogo de
-- entidades federativas del INEGI (ND950010 la escribe con dos dígitos).
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

CREATE TABLE IF NOT EXISTS dbDECLARACION_DATOSFIJOS (
    CLAVE_EMPRESA  citext NOT NULL PRIMARY KEY,
    RAZON          citext NULL,
    RFC_RS         citext NULL,
    CURP_RS        citext NULL,
    REPRESENTANTE  citext NULL,
    RFC_RL         citext NULL,
    CURP_RL        citext NULL
);

CREATE TABLE IF NOT EXISTS dbDECLARACION_TRABAJADORES (
    CLAVE_TRABAJADOR citext NOT NULL PRIMARY KEY
);

CREATE TABLE IF NOT EXISTS dbENTIDADES (
    CLAVE_ENTIDAD int NOT NULL PRIMARY KEY,
    nombre        citext NOT NULL
);
INSERT INTO dbENTIDADES (CLAVE_ENTIDAD, nombre) VALUES
    (1, 'AGUASCALIENTES'), (2, 'BAJA CALIFORNIA'), (3, 'BAJA CALIFORNIA SUR'), (4, 'CAMPECHE'),
    (5, 'COAHUILA'), (6, 'COLIMA'), (7, 'CHIAPAS'), (8, 'CHIHUAHUA'), (9, 'CIUDAD DE MEXICO'),
    (10, 'DURANGO'), (11, 'GUANAJUATO'), (12, 'GUERRERO'), (13, 'HIDALGO'), (14, 'JALISCO'),
    (15, 'MEXICO'), (16, 'MICHOACAN'), (17, 'MORELOS'), (18, 'NAYARIT'), (19, 'NUEVO LEON'),
    (20, 'OAXACA'), (21, 'PUEBLA'), (22, 'QUERETARO'), (23, 'QUINTANA ROO'), (24, 'SAN LUIS POTOSI'),
    (25, 'SINALOA'), (26, 'SONORA'), (27, 'TABASCO'), (28, 'TAMAULIPAS'), (29, 'TLAXCALA'),
    (30, 'VERACRUZ'), (31, 'YUCATAN'), (32, 'ZACATECAS')
ON CONFLICT (CLAVE_ENTIDAD) DO NOTHING;

CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresa_(cveempresa citext)
RETURNS TABLE (ejercicio int)
LANGUAGE sql STABLE AS $f$
    SELECT DISTINCT a.ANIO FROM dbTrabAcum_A a WHERE a.clave_empresa = $1 ORDER BY a.ANIO DESC
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_GetTrabajadoresAcumuladosEmp_(anio int, cveempresa citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, nombre_completo citext)
LANGUAGE sql STABLE AS $f$
    SELECT DISTINCT a.CLAVE_TRABAJADOR,
           trim(coalesce(t.txt91, '') || ' ' || coalesce(t.txt92, '') || ' ' || coalesce(t.txt93, ''))::citext
      FROM dbTrabAcum_A a LEFT JOIN dbENC77 t ON t.cve107 = a.CLAVE_TRABAJADOR
     WHERE a.ANIO = $1 AND a.clave_empresa = $2
     ORDER BY a.CLAVE_TRABAJADOR
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_GetDatosFijos_(clave_empresa citext)
RETURNS TABLE (RAZON citext, RFC_RS citext, CURP_RS citext, REPRESENTANTE citext, RFC_RL citext, CURP_RL citext)
LANGUAGE sql STABLE AS $f$
    SELECT d.RAZON, d.RFC_RS, d.CURP_RS, d.REPRESENTANTE, d.RFC_RL, d.CURP_RL
      FROM dbDECLARACION_DATOSFIJOS d WHERE d.CLAVE_EMPRESA = $1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_ActualizaDatosFijos_(razon citext, rfc_rs citext, curp_rs citext,
    representante citext, rfc_rl citext, curp_rl citext, clave_empresa citext)
RETURNS TABLE (RAZON citext, RFC_RS citext, CURP_RS citext, REPRESENTANTE citext, RFC_RL citext, CURP_RL citext)
LANGUAGE sql AS $f$
    INSERT INTO dbDECLARACION_DATOSFIJOS AS d (CLAVE_EMPRESA, RAZON, RFC_RS, CURP_RS, REPRESENTANTE, RFC_RL, CURP_RL)
    VALUES ($7, $1, $2, $3, $4, $5, $6)
    ON CONFLICT (CLAVE_EMPRESA) DO UPDATE SET RAZON = EXCLUDED.RAZON, RFC_RS = EXCLUDED.RFC_RS,
        CURP_RS = EXCLUDED.CURP_RS, REPRESENTANTE = EXCLUDED.REPRESENTANTE, RFC_RL = EXCLUDED.RFC_RL,
        CURP_RL = EXCLUDED.CURP_RL
    RETURNING d.RAZON, d.RFC_RS, d.CURP_RS, d.REPRESENTANTE, d.RFC_RL, d.CURP_RL
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_CreaTablaTrabajadores_(operacion citext, clave_trabajador citext)
RETURNS void
LANGUAGE plpgsql AS $f$
BEGIN
    IF $1 = 'C' THEN
        DELETE FROM dbDECLARACION_TRABAJADORES;
    ELSIF $1 = 'I' THEN
        INSERT INTO dbDECLARACION_TRABAJADORES (CLAVE_TRABAJADOR) VALUES ($2) ON CONFLICT DO NOTHING;
    END IF;
END
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_ValidaNegativosMelretix2011_(cveempresa citext)
RETURNS TABLE (errores citext)
LANGUAGE sql STABLE AS $f$
    SELECT (CASE WHEN EXISTS (
                SELECT 1 FROM dbTrabAcum_A a JOIN dbDECLARACION_TRABAJADORES s ON s.CLAVE_TRABAJADOR = a.CLAVE_TRABAJADOR
                 WHERE a.clave_empresa = $1
                   AND (a.Anual < 0 OR a.Aguinaldo < 0 OR a.Ptu < 0 OR a.Finiquito < 0 OR a.FondoAhorro < 0))
            THEN 'S' ELSE 'N' END)::citext
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoEstados_()
RETURNS TABLE (CLAVE_ENTIDAD int, nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT e.CLAVE_ENTIDAD, e.nombre FROM dbENTIDADES e ORDER BY e.CLAVE_ENTIDAD
$f$;

-- Declaración anual 2011 en adelante (ND950010 -> GeneraArchivoMelretix2011 y el reporte Formulario2011_R): un renglón por
-- trabajador de la selección (dbDECLARACION_TRABAJADORES) con acumulados de la empresa en el ejercicio, con los campos 1
-- a 134 del formato (los títulos de GeneraArchivoMelretix2011). Lo acumulado por concepto en el año es Anual + Aguinaldo
-- + Ptu + ESPECIAL + FondoAhorro de dbTrabAcum_A (con @acummeses 'SI', la suma de los meses de dbTrabAcum_M que nombra
-- @sumameses, "Enero + Marzo"); Finiquito va a los pagos por separación. Las percepciones van al renglón de la
-- declaración de su concepto (dbENC49.RENGLONDEM, dbDEMRENGLON de 033: 1 sueldos -> campos 58/59, 2 gratificación anual
-- -> 60/61, 3 prima vacacional -> 66/67, otro -> 112/113 otros ingresos; 0 no aplica), gravado o exento según RUBRODEM
-- ('G' / 'E'); el impuesto retenido son las deducciones ISR / ISPT (o referencia SAT 002); el ISR del ejercicio sale de la
-- tarifa anual '177' sobre lo gravado. Campo 9 (cálculo anual del patrón): '1' si el trabajador tiene ajuste anual 'SI'
-- del ejercicio (dbAJUSTE_ANUAL de 082), y entonces el saldo a favor (campo 118) es lo retenido de más. Campos 31 y 32:
-- @asimilados y @PagoPatron. @DiasAnual no cambia ningún campo.
CREATE OR REPLACE FUNCTION sp_CLS_DECLARACION_CalculaDeclaracionAnual2011_(anio citext, diasanual int, asimilados boolean,
    pagopatron boolean, cveempresa citext, acummeses citext DEFAULT 'NO', sumameses citext DEFAULT '')
RETURNS TABLE (CLAVE_TRABAJADOR citext, campo1 int, campo2 int, campo3 citext, campo4 citext, campo5 citext,
               campo6 citext, campo7 citext, campo8 citext, campo9 citext, campo10 citext, campo11 citext,
               campo12 citext, campo13 citext, campo14 citext, campo15 citext, campo16 citext, campo17 citext,
               campo18 citext, campo19 citext, campo20 citext, campo21 citext, campo22 citext, campo23 citext,
               campo24 citext, campo25 citext, campo26 citext, campo27 citext, campo28 citext, campo29 citext,
               campo30 citext, campo31 citext, campo32 citext, campo33 numeric(18,2), campo34 numeric(18,2),
               campo35 numeric(18,2), campo36 numeric(18,2), campo37 numeric(18,2), campo38 numeric(18,2),
               campo39 numeric(18,2), campo40 numeric(18,2), campo41 numeric(18,2), campo42 numeric(18,2),
               campo43 numeric(18,2), campo44 numeric(18,2), campo45 numeric(18,2), campo46 numeric(18,2),
               campo47 numeric(18,2), campo48 numeric(18,2), campo49 numeric(18,2), campo50 numeric(18,2),
               campo51 numeric(18,2), campo52 numeric(18,2), campo53 numeric(18,2), campo54 numeric(18,2),
               campo55 numeric(18,2), campo56 numeric(18,2), campo57 numeric(18,2), campo58 numeric(18,2),
               campo59 numeric(18,2), campo60 numeric(18,2), campo61 numeric(18,2), campo62 numeric(18,2),
               campo63 numeric(18,2), campo64 numeric(18,2), campo65 numeric(18,2), campo66 numeric(18,2),
               campo67 numeric(18,2), campo68 numeric(18,2), campo69 numeric(18,2), campo70 numeric(18,2),
               campo71 numeric(18,2), campo72 numeric(18,2), campo73 numeric(18,2), campo74 numeric(18,2),
               campo75 numeric(18,2), campo76 numeric(18,2), campo77 numeric(18,2), campo78 numeric(18,2),
               campo79 numeric(18,2), campo80 numeric(18,2), campo81 numeric(18,2), campo82 numeric(18,2),
               campo83 numeric(18,2), campo84 numeric(18,2), campo85 numeric(18,2), campo86 numeric(18,2),
               campo87 numeric(18,2), campo88 numeric(18,2), campo89 numeric(18,2), campo90 numeric(18,2),
               campo91 numeric(18,2), campo92 numeric(18,2), campo93 numeric(18,2), campo94 numeric(18,2),
               campo95 numeric(18,2), campo96 numeric(18,2), campo97 numeric(18,2), campo98 numeric(18,2),
               campo99 numeric(18,2), campo100 numeric(18,2), campo101 numeric(18,2), campo102 numeric(18,2),
               campo103 numeric(18,2), campo104 numeric(18,2), campo105 numeric(18,2), campo106 numeric(18,2),
               campo107 numeric(18,2), campo108 numeric(18,2), campo109 numeric(18,2), campo110 numeric(18,2),
               campo111 numeric(18,2), campo112 numeric(18,2), campo113 numeric(18,2), campo114 numeric(18,2),
               campo115 numeric(18,2), campo116 numeric(18,2), campo117 numeric(18,2), campo118 numeric(18,2),
               campo119 numeric(18,2), campo120 numeric(18,2), campo121 numeric(18,2), campo122 numeric(18,2),
               campo123 numeric(18,2), campo124 numeric(18,2), campo125 numeric(18,2), campo126 numeric(18,2),
               campo127 numeric(18,2), campo128 numeric(18,2), campo129 numeric(18,2), campo130 numeric(18,2),
               campo131 numeric(18,2), campo132 numeric(18,2), campo133 numeric(18,2), campo134 numeric(18,2))
LANGUAGE sql STABLE AS $f$
    WITH q AS (
        SELECT array(SELECT lower(trim(x)) FROM regexp_split_to_table(coalesce($7, ''), '\+') x WHERE trim(x) <> '') AS meses
    ), c AS (
        SELECT a.CLAVE_TRABAJADOR, k.cve94 AS tipo, k.txt79, k.REFERENCIA_SAT, k.RENGLONDEM, k.RUBRODEM, a.Finiquito,
               (CASE WHEN upper(coalesce($6, '')) = 'SI'
                     THEN coalesce((SELECT sum(
                                 (CASE WHEN 'enero' = ANY (q.meses) THEN m.Enero ELSE 0 END) +
                                 (CASE WHEN 'febrero' = ANY (q.meses) THEN m.Febrero ELSE 0 END) +
                                 (CASE WHEN 'marzo' = ANY (q.meses) THEN m.Marzo ELSE 0 END) +
                                 (CASE WHEN 'abril' = ANY (q.meses) THEN m.Abril ELSE 0 END) +
                                 (CASE WHEN 'mayo' = ANY (q.meses) THEN m.Mayo ELSE 0 END) +
                                 (CASE WHEN 'junio' = ANY (q.meses) THEN m.Junio ELSE 0 END) +
                                 (CASE WHEN 'julio' = ANY (q.meses) THEN m.Julio ELSE 0 END) +
                                 (CASE WHEN 'agosto' = ANY (q.meses) THEN m.Agosto ELSE 0 END) +
                                 (CASE WHEN 'septiembre' = ANY (q.meses) THEN m.Septiembre ELSE 0 END) +
                                 (CASE WHEN 'octubre' = ANY (q.meses) THEN m.Octubre ELSE 0 END) +
                                 (CASE WHEN 'noviembre' = ANY (q.meses) THEN m.Noviembre ELSE 0 END) +
                                 (CASE WHEN 'diciembre' = ANY (q.meses) THEN m.Diciembre ELSE 0 END))
                                      FROM dbTrabAcum_M m
                                     WHERE m.CLAVE_TRABAJADOR = a.CLAVE_TRABAJADOR AND m.clave_empresa = a.clave_empresa
                                       AND m.anio = a.ANIO AND m.CLAVE_CONCEPTO = a.CLAVE_CONCEPTO), 0)
                     ELSE a.Anual + a.Aguinaldo + a.Ptu + a.ESPECIAL + a.FondoAhorro END) AS importe
          FROM q, dbTrabAcum_A a
          JOIN dbDECLARACION_TRABAJADORES s ON s.CLAVE_TRABAJADOR = a.CLAVE_TRABAJADOR
          LEFT JOIN LATERAL (SELECT e.cve94, e.txt79, e.REFERENCIA_SAT, e.RENGLONDEM, e.RUBRODEM FROM dbENC49 e
                              WHERE e.cve93 = a.CLAVE_CONCEPTO ORDER BY e.CVE_ENC LIMIT 1) k ON true
         WHERE a.clave_empresa = $5 AND a.ANIO = $1::int
    ), p AS (
        SELECT c.CLAVE_TRABAJADOR,
               (CASE WHEN c.tipo = 'P' AND c.RENGLONDEM > 0 THEN (CASE WHEN c.RENGLONDEM <= 3 THEN c.RENGLONDEM ELSE 4 END) ELSE 0 END) AS r,
               (CASE WHEN upper(coalesce(c.RUBRODEM, 'G')) = 'E' THEN 'E' ELSE 'G' END) AS rubro,
               c.importe, c.Finiquito,
               (c.tipo = 'D' AND (upper(c.txt79) IN ('ISR', 'ISPT') OR c.REFERENCIA_SAT = '002')) AS es_isr, c.tipo
          FROM c
    ), s AS (
        SELECT p.CLAVE_TRABAJADOR,
               sum(p.importe) FILTER (WHERE p.r = 1 AND p.rubro = 'G') AS g1, sum(p.importe) FILTER (WHERE p.r = 1 AND p.rubro = 'E') AS e1,
               sum(p.importe) FILTER (WHERE p.r = 2 AND p.rubro = 'G') AS g2, sum(p.importe) FILTER (WHERE p.r = 2 AND p.rubro = 'E') AS e2,
               sum(p.importe) FILTER (WHERE p.r = 3 AND p.rubro = 'G') AS g3, sum(p.importe) FILTER (WHERE p.r = 3 AND p.rubro = 'E') AS e3,
               sum(p.importe) FILTER (WHERE p.r = 4 AND p.rubro = 'G') AS g4, sum(p.importe) FILTER (WHERE p.r = 4 AND p.rubro = 'E') AS e4,
               coalesce(sum(p.importe) FILTER (WHERE p.r > 0 AND p.rubro = 'G'), 0) AS gravado,
               coalesce(sum(p.importe) FILTER (WHERE p.r > 0 AND p.rubro = 'E'), 0) AS exento,
               coalesce(sum(p.importe) FILTER (WHERE p.es_isr), 0) AS retenido,
               coalesce(sum(p.Finiquito) FILTER (WHERE p.tipo = 'P'), 0) AS separacion
          FROM p GROUP BY p.CLAVE_TRABAJADOR
    ), x AS (
        SELECT t.cve107, t.txt123 AS rfc, i.txt107 AS curp, t.txt91 AS paterno, t.txt92 AS materno, t.txt93 AS nombre,
               (CASE WHEN extract(year FROM t.fha90) = $1::int THEN extract(month FROM t.fha90)::int ELSE 1 END) AS mes_i,
               (CASE WHEN extract(year FROM t.fha578) = $1::int THEN extract(month FROM t.fha578)::int ELSE 12 END) AS mes_f,
               (CASE WHEN EXISTS (SELECT 1 FROM dbAJUSTE_ANUAL j WHERE j.CLAVE_TRABAJADOR = t.cve107 AND j.clave_empresa = $5
                                     AND j.anio = $1::int AND j.ajuste = 'SI') THEN '1' ELSE '2' END)::citext AS calculo_anual,
               (CASE WHEN upper(left(t.cve329, 1)) = 'S' THEN '1' ELSE '2' END)::citext AS sindicalizado,
               floor((least(coalesce(t.fha578::date, make_date($1::int, 12, 31)), make_date($1::int, 12, 31)) - t.fha90::date) / 365.25) AS anios,
               coalesce(s.g1, 0) AS g1, coalesce(s.e1, 0) AS e1, coalesce(s.g2, 0) AS g2, coalesce(s.e2, 0) AS e2,
               coalesce(s.g3, 0) AS g3, coalesce(s.e3, 0) AS e3, coalesce(s.g4, 0) AS g4, coalesce(s.e4, 0) AS e4,
               s.gravado, s.exento, s.retenido, s.separacion,
               coalesce((SELECT r.cuota_fija + (s.gravado - r.limite_inferior) * r.excedente / 100
                           FROM sp_CLS_IMPUESTOS_GetTablaImpuestos_('177', s.gravado) r), 0) AS isr_anual
          FROM s JOIN dbENC77 t ON t.cve107 = s.CLAVE_TRABAJADOR AND t.cve340 = $5 AND t.NUM_DOC > 0
          LEFT JOIN dbENC70 i ON i.NUM_DOC = t.num74
    )
    SELECT x.cve107, x.mes_i, x.mes_f, x.rfc, x.curp, x.paterno, x.materno, x.nombre, '01', x.calculo_anual, '1',
           '2', NULL, x.sindicalizado, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL,
           NULL, NULL, NULL, (CASE WHEN x.separacion <> 0 THEN '1' ELSE '2' END),
           (CASE WHEN $3 THEN '1' ELSE '2' END), (CASE WHEN $4 THEN '1' ELSE '2' END), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((x.separacion)::numeric, 2), round((x.anios)::numeric, 2),
           round((0)::numeric, 2), round((x.separacion)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((x.g1)::numeric, 2), round((x.e1)::numeric, 2), round((x.g2)::numeric, 2),
           round((x.e2)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((x.g3)::numeric, 2), round((x.e3)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((x.g4)::numeric, 2),
           round((x.e4)::numeric, 2), round((x.gravado)::numeric, 2), round((x.exento)::numeric, 2),
           round((x.retenido)::numeric, 2), round((0)::numeric, 2),
           round(((CASE WHEN x.calculo_anual = '1' THEN greatest(x.retenido - x.isr_anual, 0) ELSE 0 END))::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((x.gravado + x.exento)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((0)::numeric, 2), round((x.isr_anual)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2), round((x.isr_anual)::numeric, 2), round((0)::numeric, 2), round((0)::numeric, 2),
           round((0)::numeric, 2)
      FROM x
     ORDER BY x.cve107
$f$;
