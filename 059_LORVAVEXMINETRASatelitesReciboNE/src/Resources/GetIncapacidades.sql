-- Incapacidades de un recibo timbrado (formato de impresión del recibo de nómina).
CREATE PROCEDURE RPT_USP_GetIncapacidad @ComprobanteId int, @ComprobanteBookId int
AS
SELECT TipoIncapacidad, DiasIncapacidad, ISNULL(DescuentoIncapacidad, 0) AS ImporteMonetario
  FROM eRecibos
 WHERE NUM_DOC > 0 AND ComprobanteId = @ComprobanteId AND ComprobanteBookId = @ComprobanteBookId AND TipoMovimiento = 'I'
