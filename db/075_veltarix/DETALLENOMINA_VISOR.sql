-- REPDETALLEXCONCEPTONOMINAVISOR (usp_RPT_REPDETALLEXCONCEPTONOMINAVISOR @RFC, @ANIO, @CLAVE; la tabla DET de
-- CLS_VISORSATNOMINA_BAL.GetDetalleVisorNomina): lo mismo que REPDETALLEVISOR abierto por concepto de nómina (CLAVE,
-- CONCEPTO) dentro de cada tipo SAT (TIPO, CLAVESAT), que relacionan las dos tablas.
SELECT R.Tipo AS TIPO, M.TipoSAT AS CLAVESAT, MAX(S.DESCRIPCION) AS DESCRIPCION, M.Clave AS CLAVE, MAX(M.Concepto) AS CONCEPTO, SUM(CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END) AS TOTAL,
       SUM(CASE WHEN MONTH(M.FechaPago) = 1 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END) AS ENERO,
       SUM(CASE WHEN MONTH(M.FechaPago) = 2 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END) AS FEBRERO,
       SUM(CASE WHEN MONTH(M.FechaPago) = 3 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END) AS MARZO,
       SUM(CASE WHEN MONTH(M.FechaPago) = 4 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END) AS ABRIL,
       SUM(CASE WHEN MONTH(M.FechaPago) = 5 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END) AS MAYO,
       SUM(CASE WHEN MONTH(M.FechaPago) = 6 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END) AS JUNIO,
       SUM(CASE WHEN MONTH(M.FechaPago) = 7 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END) AS JULIO,
       SUM(CASE WHEN MONTH(M.FechaPago) = 8 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END) AS AGOSTO,
       SUM(CASE WHEN MONTH(M.FechaPago) = 9 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END) AS SEPTIEMBRE,
       SUM(CASE WHEN MONTH(M.FechaPago) = 10 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END) AS OCTUBRE,
       SUM(CASE WHEN MONTH(M.FechaPago) = 11 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END) AS NOVIEMBRE,
       SUM(CASE WHEN MONTH(M.FechaPago) = 12 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END) AS DICIEMBRE
  FROM ReglasConceptosVisor R
  JOIN (SELECT 'P' AS Tipo, P.TipoPercepcion AS TipoSAT, P.Clave, P.Concepto, C.FechaPago, C.TipoRegimen, P.ImporteGravado AS Gravado, P.ImporteExento AS Exento
           FROM PercepcionesNomina_INV P JOIN ComplementoNomina_INV C ON C.NUM_DOC = P.IdComplementoNomina JOIN ReciboNomina_INV RC ON RC.NUM_DOC = C.IdReciboNomina
          WHERE RC.EmisorRFC = @RFC AND RC.Cancelado = 0 AND YEAR(C.FechaPago) = @ANIO AND P.NUM_DOC > 0
         UNION ALL
         SELECT 'D', D.TipoDeduccion, D.Clave, D.Concepto, C.FechaPago, C.TipoRegimen, D.Importe, 0
           FROM DeduccionesNomina_INV D JOIN ComplementoNomina_INV C ON C.NUM_DOC = D.IdComplementoNomina JOIN ReciboNomina_INV RC ON RC.NUM_DOC = C.IdReciboNomina
          WHERE RC.EmisorRFC = @RFC AND RC.Cancelado = 0 AND YEAR(C.FechaPago) = @ANIO AND D.NUM_DOC > 0
         UNION ALL
         SELECT 'O', O.TipoOtroPago, O.Clave, O.Concepto, C.FechaPago, C.TipoRegimen, O.Importe, 0
           FROM OtrosPagosNomina_INV O JOIN ComplementoNomina_INV C ON C.NUM_DOC = O.IdComplementoNomina JOIN ReciboNomina_INV RC ON RC.NUM_DOC = C.IdReciboNomina
          WHERE RC.EmisorRFC = @RFC AND RC.Cancelado = 0 AND YEAR(C.FechaPago) = @ANIO AND O.NUM_DOC > 0) M
    ON M.Tipo = R.Tipo AND M.TipoSAT IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(R.Condicion, ','))
   AND (R.TipoRegimen IS NULL OR M.TipoRegimen IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(R.TipoRegimen, ',')))
  LEFT JOIN dbPERCDEDUSAT S ON S.CLAVE = M.TipoSAT AND S.TIPO = R.Tipo
 WHERE R.NUM_DOC > 0 AND R.Activo = 'SI' AND NOT R.Condicion IS NULL AND (R.Clave = @CLAVE OR R.Padre = @CLAVE)
 GROUP BY R.Tipo, M.TipoSAT, M.Clave
 ORDER BY R.Tipo, M.TipoSAT, M.Clave
