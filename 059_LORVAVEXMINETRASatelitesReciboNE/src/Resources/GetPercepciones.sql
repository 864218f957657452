-- Percepciones de un recibo timbrado (formato de impresión del recibo de nómina), con las de separación y horas extra.
CREATE PROCEDURE RPT_USP_GetPercepciones @ComprobanteId int, @ComprobanteBookId int
AS
SELECT TipoPercepcion_Deduccion AS TipoPercepcion, Clave, Concepto, ISNULL(ImporteGravado, 0) AS ImporteGravado, ISNULL(ImporteExento, 0) AS ImporteExento
  FROM eRecibos
 WHERE NUM_DOC > 0 AND ComprobanteId = @ComprobanteId AND ComprobanteBookId = @ComprobanteBookId AND TipoMovimiento IN ('P', 'S', 'H')
 ORDER BY Clave
