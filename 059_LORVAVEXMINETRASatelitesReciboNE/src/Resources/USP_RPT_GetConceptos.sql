-- Reporte de conceptos / SAT (ReciboNET AAQ): lo timbrado en el año por tipo de movimiento, clave SAT y concepto.
CREATE PROCEDURE USP_RPT_GetConceptos @Anio int
AS
SELECT TipoMovimiento, TipoPercepcion_Deduccion AS ClaveSAT, Clave, Concepto, SUM(ISNULL(ImporteGravado, 0)) AS Gravado, SUM(ISNULL(ImporteExento, 0)) AS Exento,
       SUM(ISNULL(ImporteGravado, 0) + ISNULL(ImporteExento, 0)) AS Total
  FROM eRecibos
 WHERE NUM_DOC > 0 AND Procesado = 1 AND ISNULL(IsCanceled, 0) = 0 AND YEAR(FechaPago) = @Anio AND TipoMovimiento IN ('P', 'S', 'H', 'D', 'I')
 GROUP BY TipoMovimiento, TipoPercepcion_Deduccion, Clave, Concepto
 ORDER BY TipoMovimiento, Clave
