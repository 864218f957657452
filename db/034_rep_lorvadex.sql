-- Lo que pide a la base del sistema (esquema espirit) REP_LORVADEX (034) al abrir NR150010 ("REPORTE DE CONCEPTOS
-- (PUESTOS Y DEPTOS)"): el catálogo completo de conceptos (014 CLS_CATALOGOS.GetCatalogoConceptosCompleto, como las
-- copias de 068 y 069). La pantalla filtra por Tipo_Concepto ('P', 'D', 'C') y muestra clave_nombre con valor
-- CLAVE_CONCEPTO. Conceptos: dbENC49 (db/031_capturas.sql): cve93 clave, txt79 descripción, cve94 tipo.
--   sp_R_CatalogoConceptosCompleto_()
SET search_path = espirit, compat, public;

CREATE OR REPLACE FUNCTION sp_R_CatalogoConceptosCompleto_()
RETURNS TABLE (clave_concepto citext, descripcion citext, tipo_concepto citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT c.cve93, c.txt79, c.cve94, (c.cve93 || ' - ' || coalesce(c.txt79, ''))::citext
      FROM dbENC49 c
     WHERE c.cve93 IS NOT NULL
     ORDER BY c.cve93
$f$;
