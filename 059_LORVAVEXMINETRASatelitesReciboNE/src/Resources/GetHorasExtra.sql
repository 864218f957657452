-- Horas extra de un recibo timbrado (formato de impresión del recibo de nómina).
CREATE PROCEDURE RPT_USP_GetHorasExtra @ComprobanteId int, @ComprobanteBookId int
AS
SELECT DiasHorasExtra AS Dias, TipoHorasExtra AS TipoHoras, HorasExtra, ImportePagadoHorasExtra AS ImportePagado
  FROM eRecibos
 WHERE NUM_DOC > 0 AND ComprobanteId = @ComprobanteId AND ComprobanteBookId = @ComprobanteBookId AND TipoMovimiento = 'H'
