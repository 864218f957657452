-- Lo que piden a la base del sistema (esquema espirit) REVFINIQUITOS (029) y AGUINALDO (022) al abrir sus pantallas.
--
--   dbTRABNOMI_ACT.CALCULADO   marca del trabajador ya calculado en la nómina actual; FALTANCALCULAR (029, clave
--                              FALTANCALCULAR) lista a los que la tienen (RTRIM(N.CALCULADO) <> ''). La tabla es de 067.
--   sp_CLS_CATALOGOS_GetCatalogoTiposFactores_Pfl_(@USUARIO, @CVEEMPRESA)   CLS_CATALOGOS.GetCatalogoTiposFactoresPfl
--                              (022 NA100010: tipos de trabajador, CLAVE_FACTOR / nombre_factor), de dbENC4 (068).
SET search_path = espirit, compat, public;
SET check_function_bodies = off;

ALTER TABLE dbTRABNOMI_ACT ADD COLUMN IF NOT EXISTS CALCULADO citext NOT NULL DEFAULT '';

CREATE OR REPLACE FUNCTION sp_CLS_CATALOGOS_GetCatalogoTiposFactores_Pfl_(usuario citext, cveempresa citext)
RETURNS TABLE (clave_factor citext, nombre_factor citext, clave_nombre citext)
LANGUAGE sql STABLE AS $f$
    SELECT f.cve6, f.txt4, f.cve6 || ' - ' || f.txt4 FROM dbENC4 f
     WHERE f.clave_empresa = $2 ORDER BY f.cve6
$f$;
