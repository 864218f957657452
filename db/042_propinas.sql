-- PROPINAS (013): reparto de un monto de propinas entre los trabajadores en un rango de fechas (NP100010 -> NP200010
-- -> NP210010) y sus catálogos de puntuación (ABCPROPINAS), en la base del sistema (esquema espirit).
--   dtENC_ABCPROPINAS   grupos por carácter del tipo de trabajador (la primera letra de dbENC77.cve329: C confianza,
--                       S sindicalizado) con su descripción y su porcentaje (la puntuación del grupo en el reparto)
--   dtDET_ABCPROPINAS   puntuaciones por carácter (Puntuacion es la clave del renglón) con su porcentaje
--   sp_CLS_PRP_CalculoDePRP_(@fecha_i, @fecha_f, @monto_repartir, @CLAVES_AUSENTISMO, @CLAVE_INCAPACIDADES,
--       @puntuacion, @CLAVES_SEPTIMO): los filtros son texto de SQL que arma NP100010 (" AND (D.cve147 IN ('F','I'))",
--       " AND (D.cve356 IN ('EG'))"); de cada uno se toma la lista de claves entre comillas (calc_claves_filtro de 080).
--       Por trabajador vigente en el rango: días transcurridos desde su ingreso o la fecha inicial hasta su baja o la
--       final, menos los días de sus ausentismos de los tipos escogidos (libro dbENC97/dbDET97: cve147 tipo, cve356 rama
--       de la incapacidad, num106 días; una incapacidad cuenta si su rama está en la lista o la lista va vacía) y un
--       sexto más por cada día de los tipos escogidos para el séptimo día. El monto se reparte en proporción a los días
--       trabajados por la puntuación del grupo del trabajador (100 sin grupo); @puntuacion llega como 0 (NP100010).
--   sp_CLS_PRP_GetAusentismosPRPByTrabajador_ / sp_CLS_PRP_GetMovimientosPRPByTrabajador_(@CLAVE_TRABAJADOR,
--       @fecha_i, @fecha_f): ausentismos por tipo y movimientos de salario del rango (NP210010).
--   sp_CAP_GetCatalogoENC_/UpdateCatalogoENC_ABCPropinas_, sp_CAP_GetCatalogoDET_/InsertCatalogoDET_/
--       UpdateCatalogoDET_ABCPropinas_: los dos catálogos (la pantalla busca y borra renglones con SQL en línea).
-- Datos iniciales: los grupos C (100) y S (50) y una puntuación por grupo.
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

CREATE TABLE IF NOT EXISTS dtENC_ABCPROPINAS (
    CaracterTipoTrabajador citext NOT NULL PRIMARY KEY,
    Descripcion            citext NOT NULL,
    Porcentaje             float NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS dtDET_ABCPROPINAS (
    Puntuacion             citext NOT NULL PRIMARY KEY,
    CaracterTipoTrabajador citext NOT NULL,
    Porcentaje             float NOT NULL DEFAULT 0
);

CREATE OR REPLACE FUNCTION sp_CLS_PRP_CalculoDePRP_(fecha_i timestamp, fecha_f timestamp, monto_repartir float,
    claves_ausentismo citext, clave_incapacidades citext, puntuacion int, claves_septimo citext)
RETURNS TABLE (CLAVE_TRABAJADOR citext, Nombre citext, CLAVE_DEPTO citext, CLAVE_Puesto citext, fecha_alta timestamp,
               fecha_Baja timestamp, Puntuacion float, Estatus citext, Dias_Total float, Ausentismo float,
               Dias_Trabajados float, Total float)
LANGUAGE sql STABLE AS $f$
    WITH t AS (
        SELECT w.cve107, trim(coalesce(w.txt91, '') || ' ' || coalesce(w.txt92, '') || ' ' || coalesce(w.txt93, ''))::citext AS nombre,
               w.cve109, w.cve110, w.fha90, w.fha578, w.cve343, coalesce(g.Porcentaje, 100) AS punt,
               greatest(w.fha90::date, $1::date) AS ini, least(coalesce(w.fha578::date, $2::date), $2::date) AS fin
          FROM dbENC77 w LEFT JOIN dtENC_ABCPROPINAS g ON g.CaracterTipoTrabajador = left(w.cve329, 1)
         WHERE w.NUM_DOC > 0 AND w.fha90::date <= $2::date AND (w.fha578 IS NULL OR w.fha578::date >= $1::date)
    ), a AS (
        SELECT t.*, (t.fin - t.ini + 1)::float AS dias,
               coalesce((SELECT sum(coalesce(d.num106, 1)
                                    * ((CASE WHEN d.cve147 = ANY (calc_claves_filtro($4))
                                              AND (cardinality(calc_claves_filtro($5)) = 0 OR coalesce(d.cve356, '') = ''
                                                   OR d.cve356 = ANY (calc_claves_filtro($5))) THEN 1 ELSE 0 END)
                                       + (CASE WHEN d.cve147 = ANY (calc_claves_filtro($7)) THEN 1.0 / 6 ELSE 0 END)))
                           FROM dbENC97 h JOIN dbDET97 d ON d.NUM_DOC = h.NUM_DOC
                          WHERE h.cve146 = t.cve107 AND d.fha194::date BETWEEN t.ini AND t.fin), 0)::float AS aus
          FROM t
    ), r AS (
        SELECT a.*, greatest(a.dias - a.aus, 0) AS trab FROM a
    )
    SELECT r.cve107, r.nombre, r.cve109, r.cve110, r.fha90, r.fha578, r.punt,
           (CASE WHEN r.cve343 = 'SI' THEN 'ACTIVO' ELSE 'BAJA' END)::citext, r.dias, round(r.aus::numeric, 2)::float, round(r.trab::numeric, 2)::float,
           round(($3 * r.trab * r.punt / nullif(sum(r.trab * r.punt) OVER (), 0))::numeric, 2)::float
      FROM r
     WHERE r.trab > 0
     ORDER BY r.cve107
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_PRP_GetAusentismosPRPByTrabajador_(clave_trabajador citext, fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (CLAVE_AUSENTISMO citext, descripcion citext, CLAVE_RAMA citext, cantidad float)
LANGUAGE sql STABLE AS $f$
    SELECT d.cve147, max(d.txt195)::citext, coalesce(d.cve356, '')::citext, sum(coalesce(d.num106, 1))::float
      FROM dbENC97 h JOIN dbDET97 d ON d.NUM_DOC = h.NUM_DOC
     WHERE h.cve146 = $1 AND d.fha194::date BETWEEN $2::date AND $3::date
     GROUP BY d.cve147, coalesce(d.cve356, '')
     ORDER BY 1
$f$;

CREATE OR REPLACE FUNCTION sp_CLS_PRP_GetMovimientosPRPByTrabajador_(clave_trabajador citext, fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (CLAVE_MOVIMIENTO citext, fecha_movimiento timestamp, salario_diario float)
LANGUAGE sql STABLE AS $f$
    SELECT d.cve144, d.fha188, d.num102
      FROM dbENC89 e JOIN dbDET89 d ON d.CVE_ENC = e.CVE_ENC
     WHERE e.cve139 = $1 AND d.fha188::date BETWEEN $2::date AND $3::date
     ORDER BY d.fha188, d.idDet
$f$;

-- ---------------------------------------------------------------------------------------------------------
-- Catálogos de puntuación (ABCPROPINAS)
-- ---------------------------------------------------------------------------------------------------------
CREATE OR REPLACE FUNCTION sp_CAP_GetCatalogoENC_ABCPropinas_()
RETURNS TABLE (CaracterTipoTrabajador citext, Descripcion citext, Porcentaje float)
LANGUAGE sql STABLE AS $f$
    SELECT e.CaracterTipoTrabajador, e.Descripcion, e.Porcentaje FROM dtENC_ABCPROPINAS e ORDER BY 1
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateCatalogoENC_ABCPropinas_(descripcion citext, porcentaje float)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dtENC_ABCPROPINAS SET Porcentaje = $2 WHERE dtENC_ABCPROPINAS.Descripcion = $1
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_GetCatalogoDET_ABCPropinas_()
RETURNS TABLE (CaracterTipoTrabajador citext, Puntuacion citext, Porcentaje float)
LANGUAGE sql STABLE AS $f$
    SELECT d.CaracterTipoTrabajador, d.Puntuacion, d.Porcentaje FROM dtDET_ABCPROPINAS d ORDER BY 1, 2
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_InsertCatalogoDET_ABCPropinas_(caracter citext, puntuacion citext, porcentaje float)
RETURNS void
LANGUAGE sql AS $f$
    INSERT INTO dtDET_ABCPROPINAS (CaracterTipoTrabajador, Puntuacion, Porcentaje) VALUES ($1, $2, $3)
$f$;

CREATE OR REPLACE FUNCTION sp_CAP_UpdateCatalogoDET_ABCPropinas_(caracter citext, puntuacion citext, porcentaje float)
RETURNS void
LANGUAGE sql AS $f$
    UPDATE dtDET_ABCPROPINAS SET CaracterTipoTrabajador = $1, Porcentaje = $3 WHERE dtDET_ABCPROPINAS.Puntuacion = $2
$f$;

INSERT INTO dtENC_ABCPROPINAS (CaracterTipoTrabajador, Descripcion, Porcentaje)
VALUES ('C', 'CONFIANZA', 100), ('S', 'SINDICALIZADO', 50) ON CONFLICT DO NOTHING;
INSERT INTO dtDET_ABCPROPINAS (Puntuacion, CaracterTipoTrabajador, Porcentaje)
VALUES ('10', 'C', 100), ('5', 'S', 50) ON CONFLICT DO NOTHING;
