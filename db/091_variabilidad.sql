-- Lo que pide a la base del sistema (esquema espirit) VARIABILIDAD (070) a través de su CLS_IMSS.
-- Tablas de 030 que se usan tal cual: dbENC77 trabajadores (cve107 clave, txt91/txt92/txt93 paterno, materno, nombre,
-- fha90 ingreso, ANTIGUEDAD, TIPO_FACTOR, num316 factor, num65/num66/num67 sueldo diario, variable, integrado,
-- num273 integrado Infonavit, cve343 activo).
-- Procedimientos:
--   sp_CLS_IMSS_GatKardexVariableDeImss_()   kardex de salario variable IMSS de los trabajadores activos (NC400010,
--                                            clave 40), con las columnas que NC400010 muestra. Ninguna tabla conocida
--                                            guarda el número de afiliación: numero_afiliacion sale vacío.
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
