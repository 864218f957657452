-- NOMINASIMPORTADAS (usp_RPT_NOMINASIMPORTADAS @MES, @ANIO; menú de reportes de VeltaRix "NOMIEXCEL RECIBO SAT"): las
-- nóminas importadas de los CFDI del mes, una por emisor, fecha de pago y tipo de nómina, con cuántos recibos trae, sus
-- totales y cuántos están cancelados.
SELECT R.EmisorRFC, MAX(R.EmisorRazonSocial) AS EmisorRazonSocial, C.FechaPago, C.TipoNomina, COUNT(*) AS Recibos, SUM(CASE WHEN R.Cancelado = 1 THEN 1 ELSE 0 END) AS Cancelados,
       SUM(C.TotalPercepciones) AS TotalPercepciones, SUM(C.TotalDeducciones) AS TotalDeducciones, SUM(C.TotalOtrosPagos) AS TotalOtrosPagos, SUM(R.Total) AS Total
  FROM ReciboNomina_INV R JOIN ComplementoNomina_INV C ON C.IdReciboNomina = R.NUM_DOC
 WHERE R.NUM_DOC > 0 AND YEAR(C.FechaPago) = @ANIO AND MONTH(C.FechaPago) = @MES
 GROUP BY R.EmisorRFC, C.FechaPago, C.TipoNomina
 ORDER BY C.FechaPago, R.EmisorRFC
