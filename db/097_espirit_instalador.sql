-- Instalador de Espirit (014 CLS_CHKEspiritBAL.InsertProcessDefault, Espirit1.exe CHK): los tres procedimientos que
-- llama, sin parámetros, después de crear los procedimientos. Sobre la base de db/ no tienen nada que hacer: las tablas
-- históricas ya traen sus campos, los índices están en cada tabla y no hay campos nuevos por llenar.
SET search_path = espirit, compat, public;

CREATE OR REPLACE FUNCTION sp_IntegraCamposHistoricos_() RETURNS void LANGUAGE sql AS $f$ $f$;
CREATE OR REPLACE FUNCTION sp_GeneraIndicesEspirit_() RETURNS void LANGUAGE sql AS $f$ $f$;
CREATE OR REPLACE FUNCTION sp_IntegraValoresCamposNuevosEspirit_() RETURNS void LANGUAGE sql AS $f$ $f$;
