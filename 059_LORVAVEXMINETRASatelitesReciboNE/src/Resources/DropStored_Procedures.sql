-- Quita los procedimientos de los reportes de ReciboNET para que la verificación de tablas los vuelva a crear.
IF OBJECT_ID('USP_RPT_GetDeducciones') IS NOT NULL DROP PROCEDURE USP_RPT_GetDeducciones
IF OBJECT_ID('RPT_USP_GetPercepciones') IS NOT NULL DROP PROCEDURE RPT_USP_GetPercepciones
IF OBJECT_ID('RPT_USP_GetIncapacidad') IS NOT NULL DROP PROCEDURE RPT_USP_GetIncapacidad
IF OBJECT_ID('RPT_USP_GetHorasExtra') IS NOT NULL DROP PROCEDURE RPT_USP_GetHorasExtra
IF OBJECT_ID('RPT_USP_GetTipoNomina') IS NOT NULL DROP PROCEDURE RPT_USP_GetTipoNomina
IF OBJECT_ID('USP_RPT_GetConceptos') IS NOT NULL DROP PROCEDURE USP_RPT_GetConceptos
