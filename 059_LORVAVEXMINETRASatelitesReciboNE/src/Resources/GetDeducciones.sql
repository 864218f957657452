-- Deducciones de un recibo timbrado (formato de impresión del recibo de nómina): las de eRecibos del comprobante.
CREATE PROCEDURE USP_RPT_GetDeducciones @ComprobanteId int, @ComprobanteBookId int
AS
SELECT TipoPercepcion_Deduccion AS TipoDeduccion, Clave, Concepto, ISNULL(ImporteGravado, 0) + ISNULL(ImporteExento, 0) AS Importe
  FROM eRecibos
 WHERE NUM_DOC > 0 AND ComprobanteId = @ComprobanteId AND ComprobanteBookId = @ComprobanteBookId AND TipoMovimiento = 'D'
 ORDER BY Clave
