-- NOMIEXCELRECIBOSAT (usp_RPT_NOMIEXCELRECIBOSAT @FECHA_I, @FECHA_F, @RFC; CLS_ReporteNominaDAL.CatalogoSatORNomina, VeltaRix AAU "Reporte Conceptos
-- XML"): lo importado de los CFDI de nómina del RFC emisor @RFC pagados entre las dos fechas, un renglón por recibo y clave SAT del catálogo
-- (P percepciones, D deducciones, O otros pagos) con su gravado, exento e importe, para sacarlo a Excel.
SELECT M.ReceptorRFC, M.NumEmpleado, M.FechaPago, M.UUID, M.Tipo, M.ClaveSAT, MAX(S.DESCRIPCION) AS Descripcion, SUM(M.Gravado) AS Gravado, SUM(M.Exento) AS Exento, SUM(M.Gravado + M.Exento) AS Importe
  FROM (SELECT RC.NUM_DOC AS Recibo, RC.UUID, RC.ReceptorRFC, C.NumEmpleado, C.FechaPago, C.TipoRegimen, 'P' AS Tipo, P.TipoPercepcion AS ClaveSAT, P.Clave, P.Concepto, P.ImporteGravado AS Gravado, P.ImporteExento AS Exento
       FROM PercepcionesNomina_INV P JOIN ComplementoNomina_INV C ON C.NUM_DOC = P.IdComplementoNomina JOIN ReciboNomina_INV RC ON RC.NUM_DOC = C.IdReciboNomina
      WHERE RC.EmisorRFC = @RFC AND RC.Cancelado = 0 AND P.NUM_DOC > 0 AND C.FechaPago >= @FECHA_I AND C.FechaPago < DATEADD(dd, 1, @FECHA_F)
     UNION ALL
     SELECT RC.NUM_DOC, RC.UUID, RC.ReceptorRFC, C.NumEmpleado, C.FechaPago, C.TipoRegimen, 'D', D.TipoDeduccion, D.Clave, D.Concepto, D.Importe, 0
       FROM DeduccionesNomina_INV D JOIN ComplementoNomina_INV C ON C.NUM_DOC = D.IdComplementoNomina JOIN ReciboNomina_INV RC ON RC.NUM_DOC = C.IdReciboNomina
      WHERE RC.EmisorRFC = @RFC AND RC.Cancelado = 0 AND D.NUM_DOC > 0 AND C.FechaPago >= @FECHA_I AND C.FechaPago < DATEADD(dd, 1, @FECHA_F)
     UNION ALL
     SELECT RC.NUM_DOC, RC.UUID, RC.ReceptorRFC, C.NumEmpleado, C.FechaPago, C.TipoRegimen, 'O', O.TipoOtroPago, O.Clave, O.Concepto, O.Importe, 0
       FROM OtrosPagosNomina_INV O JOIN ComplementoNomina_INV C ON C.NUM_DOC = O.IdComplementoNomina JOIN ReciboNomina_INV RC ON RC.NUM_DOC = C.IdReciboNomina
      WHERE RC.EmisorRFC = @RFC AND RC.Cancelado = 0 AND O.NUM_DOC > 0 AND C.FechaPago >= @FECHA_I AND C.FechaPago < DATEADD(dd, 1, @FECHA_F)) M
  LEFT JOIN dbPERCDEDUSAT S ON S.CLAVE = M.ClaveSAT AND S.TIPO = M.Tipo
 GROUP BY M.Recibo, M.ReceptorRFC, M.NumEmpleado, M.FechaPago, M.UUID, M.Tipo, M.ClaveSAT
 ORDER BY M.FechaPago, M.NumEmpleado, M.Tipo, M.ClaveSAT
