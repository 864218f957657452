-- Encabezado de nómina de un recibo timbrado (formato de impresión): periodo, días, trabajador y folio.
CREATE PROCEDURE RPT_USP_GetTipoNomina @ComprobanteId int, @ComprobanteBookId int
AS
SELECT TOP 1 TipoNomina, FechaPago, FechaInicialPago, FechaFinalPago, NumDiasPagados, NumEmpleado, CURP, NumSeguridadSocial, Departamento, Puesto,
       PeriodicidadPago, SalarioDiarioIntegrado, Series_Folios
  FROM eRecibos
 WHERE NUM_DOC > 0 AND ComprobanteId = @ComprobanteId AND ComprobanteBookId = @ComprobanteBookId
 ORDER BY NUM_DOC
