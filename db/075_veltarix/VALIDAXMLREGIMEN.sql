-- VALIDAXMLREGIMEN (usp_RPT_VALIDAXMLREGIMEN @RFC, @ANIO; CLS_RegimenDeduPerc_BAL.GetValidaXML, VeltaRix xINC230010):
-- los conceptos de los CFDI de nómina importados del RFC emisor y el año cuyo tipo SAT no admite el régimen del recibo
-- según el libro RegimenDeduPerc (Clave SAT, Tipo P/D/O y Regimen, la lista de regímenes que la admiten): recibo,
-- concepto, régimen y la descripción de la regla, trabajador (NUMTRAB), fechas de pago y timbrado, tipo SAT e importe
-- (las columnas de la rejilla de xINC230010). Los tipos SAT que el libro no trae no se validan.
SELECT M.UUID, M.Clave, M.Concepto, M.TipoRegimen AS Regimen, R.Descripcion, M.NumEmpleado AS NUMTRAB, M.FechaPago, M.FechaTimbrado,
       M.ReceptorRFC, M.Tipo, M.ClaveSAT, M.Gravado + M.Exento AS Importe,
       'El régimen ' + ISNULL(M.TipoRegimen, '') + ' no admite ' + M.Tipo + ' ' + M.ClaveSAT AS Error
  FROM (SELECT RC.NUM_DOC AS Recibo, RC.UUID, RC.FechaTimbrado, RC.ReceptorRFC, C.NumEmpleado, C.FechaPago, C.TipoRegimen, 'P' AS Tipo, P.TipoPercepcion AS ClaveSAT, P.Clave, P.Concepto, P.ImporteGravado AS Gravado, P.ImporteExento AS Exento
       FROM PercepcionesNomina_INV P JOIN ComplementoNomina_INV C ON C.NUM_DOC = P.IdComplementoNomina JOIN ReciboNomina_INV RC ON RC.NUM_DOC = C.IdReciboNomina
      WHERE RC.EmisorRFC = @RFC AND RC.Cancelado = 0 AND P.NUM_DOC > 0 AND YEAR(C.FechaPago) = @ANIO
     UNION ALL
     SELECT RC.NUM_DOC, RC.UUID, RC.FechaTimbrado, RC.ReceptorRFC, C.NumEmpleado, C.FechaPago, C.TipoRegimen, 'D', D.TipoDeduccion, D.Clave, D.Concepto, D.Importe, 0
       FROM DeduccionesNomina_INV D JOIN ComplementoNomina_INV C ON C.NUM_DOC = D.IdComplementoNomina JOIN ReciboNomina_INV RC ON RC.NUM_DOC = C.IdReciboNomina
      WHERE RC.EmisorRFC = @RFC AND RC.Cancelado = 0 AND D.NUM_DOC > 0 AND YEAR(C.FechaPago) = @ANIO
     UNION ALL
     SELECT RC.NUM_DOC, RC.UUID, RC.FechaTimbrado, RC.ReceptorRFC, C.NumEmpleado, C.FechaPago, C.TipoRegimen, 'O', O.TipoOtroPago, O.Clave, O.Concepto, O.Importe, 0
       FROM OtrosPagosNomina_INV O JOIN ComplementoNomina_INV C ON C.NUM_DOC = O.IdComplementoNomina JOIN ReciboNomina_INV RC ON RC.NUM_DOC = C.IdReciboNomina
      WHERE RC.EmisorRFC = @RFC AND RC.Cancelado = 0 AND O.NUM_DOC > 0 AND YEAR(C.FechaPago) = @ANIO) M
  JOIN RegimenDeduPerc R ON R.Clave = M.ClaveSAT AND R.Tipo = M.Tipo AND R.NUM_DOC > 0
 WHERE NOT ISNULL(M.TipoRegimen, '') IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(R.Regimen, ','))
 ORDER BY M.FechaPago, M.NumEmpleado
