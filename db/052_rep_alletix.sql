-- Lo que pide a la base del sistema (esquema espirit) REP_ALLETIX (052) en NR980010 ("ETIQUETAS"): los trabajadores
-- de una empresa y sus sucursales dados de alta entre dos fechas (014 CLS_CATALOGOS.
-- GetCatalogoTrabajadoresConAltasEntreFechas, como las copias de 068 y 069). La pantalla los lista con
-- nombre_completo y CLAVE_TRABAJADOR. CLAVE_EMPRESA y CLAVE_SUCURSALES llegan como los arma el prefiltro de 062
-- (CTRL_PREFILTRO.clbClaves): una lista entre paréntesis, "('001')" y "('MTY','GDL')"; aquí se toman como listas
-- de claves, no como SQL. Trabajadores: dbENC77 (db/030_espirit.sql): cve107 clave, txt91/txt92/txt93 nombre,
-- cve340 empresa, cve111 sucursal, fha569 alta.
--   sp_GRL_GetTrabajadoresConAltaEntreRangodeFechas_(CLAVE_EMPRESA, CLAVE_SUCURSALES, fecha_i, fecha_f)
SET search_path = espirit, compat, public;

CREATE OR REPLACE FUNCTION sp_GRL_GetTrabajadoresConAltaEntreRangodeFechas_(clave_empresa citext,
    clave_sucursales citext, fecha_i timestamp, fecha_f timestamp)
RETURNS TABLE (clave_trabajador citext, nombre_completo citext, clave_compania citext, clave_sucursal citext,
               fecha_alta timestamp)
LANGUAGE sql STABLE AS $f$
    SELECT t.cve107, concat_ws(' ', t.txt91, t.txt92, t.txt93)::citext, t.cve340, t.cve111, t.fha569
      FROM dbENC77 t
     WHERE t.cve340 = ANY (string_to_array(regexp_replace($1::text, '[()'' ]', '', 'g'), ',')::citext[])
       AND t.cve111 = ANY (string_to_array(regexp_replace($2::text, '[()'' ]', '', 'g'), ',')::citext[])
       AND t.fha569::date BETWEEN $3::date AND $4::date
     ORDER BY t.cve107
$f$;
