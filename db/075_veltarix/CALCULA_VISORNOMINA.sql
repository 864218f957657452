-- CALCULAVISORNOMINA (usp_RPT_CALCULAVISORNOMINA @RFC, @PERIODO; CLS_VISORSATNOMINA_BAL.LoadDetalleVisorNomina, pantalla
-- xINC190010): arma el lado de nómina del visor SAT (book DetalleVisorNomina) del RFC emisor y el año con los recibos
-- importados (_INV, sin los cancelados). Cada regla activa de ReglasConceptosVisor con Condicion suma por mes los
-- importes de su Tipo (P percepciones, D deducciones, O otros pagos) cuyos tipos SAT están en la Condicion (Importe:
-- G gravado, E exento, otro ambos; TipoRegimen, si lo trae, filtra el régimen del complemento); una regla sin Condicion
-- es un grupo y suma las reglas que la tienen de Padre. Regresa los conceptos calculados.
DECLARE @BITACORA int, @ENC int, @DOC int, @BLOQ int
SELECT @BITACORA = ISNULL(MAX(Bitacora), 0) + 1 FROM DetalleVisorNomina
SELECT @BLOQ = CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = 'DetalleVisorNomina'
UPDATE DetalleVisorNomina SET NUM_DOC = -ABS(NUM_DOC) WHERE RFC = @RFC AND Periodo = @PERIODO
SELECT @ENC = ISNULL(MAX(CVE_ENC), 0), @DOC = ISNULL(MAX(ABS(NUM_DOC)), 0) FROM DetalleVisorNomina
INSERT INTO DetalleVisorNomina (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, Concepto, Clave, Dependencia, RFC, Periodo, Bitacora, Total, Enero, Febrero, Marzo, Abril, Mayo, Junio, Julio, Agosto, Septiembre, Octubre, Noviembre, Diciembre)
SELECT @ENC + ROW_NUMBER() OVER (ORDER BY R.Clave), @BLOQ, @DOC + ROW_NUMBER() OVER (ORDER BY R.Clave), GETDATE(), R.Concepto, CAST(R.Clave AS int), CAST(R.Padre AS int), @RFC, @PERIODO, @BITACORA,
       ISNULL(SUM(CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END), 0),
       SUM(CASE WHEN MONTH(M.FechaPago) = 1 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END), SUM(CASE WHEN MONTH(M.FechaPago) = 2 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END), SUM(CASE WHEN MONTH(M.FechaPago) = 3 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END), SUM(CASE WHEN MONTH(M.FechaPago) = 4 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END), SUM(CASE WHEN MONTH(M.FechaPago) = 5 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END), SUM(CASE WHEN MONTH(M.FechaPago) = 6 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END), SUM(CASE WHEN MONTH(M.FechaPago) = 7 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END), SUM(CASE WHEN MONTH(M.FechaPago) = 8 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END), SUM(CASE WHEN MONTH(M.FechaPago) = 9 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END), SUM(CASE WHEN MONTH(M.FechaPago) = 10 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END), SUM(CASE WHEN MONTH(M.FechaPago) = 11 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END), SUM(CASE WHEN MONTH(M.FechaPago) = 12 THEN CASE R.Importe WHEN 'G' THEN M.Gravado WHEN 'E' THEN M.Exento ELSE M.Gravado + M.Exento END ELSE 0 END)
  FROM ReglasConceptosVisor R
  LEFT JOIN (SELECT 'P' AS Tipo, P.TipoPercepcion AS TipoSAT, C.FechaPago, C.TipoRegimen, P.ImporteGravado AS Gravado, P.ImporteExento AS Exento
               FROM PercepcionesNomina_INV P
               JOIN ComplementoNomina_INV C ON C.NUM_DOC = P.IdComplementoNomina
               JOIN ReciboNomina_INV RC ON RC.NUM_DOC = C.IdReciboNomina
              WHERE RC.EmisorRFC = @RFC AND RC.Cancelado = 0 AND YEAR(C.FechaPago) = @PERIODO AND P.NUM_DOC > 0
             UNION ALL
             SELECT 'D', D.TipoDeduccion, C.FechaPago, C.TipoRegimen, D.Importe, 0
               FROM DeduccionesNomina_INV D
               JOIN ComplementoNomina_INV C ON C.NUM_DOC = D.IdComplementoNomina
               JOIN ReciboNomina_INV RC ON RC.NUM_DOC = C.IdReciboNomina
              WHERE RC.EmisorRFC = @RFC AND RC.Cancelado = 0 AND YEAR(C.FechaPago) = @PERIODO AND D.NUM_DOC > 0
             UNION ALL
             SELECT 'O', O.TipoOtroPago, C.FechaPago, C.TipoRegimen, O.Importe, 0
               FROM OtrosPagosNomina_INV O
               JOIN ComplementoNomina_INV C ON C.NUM_DOC = O.IdComplementoNomina
               JOIN ReciboNomina_INV RC ON RC.NUM_DOC = C.IdReciboNomina
              WHERE RC.EmisorRFC = @RFC AND RC.Cancelado = 0 AND YEAR(C.FechaPago) = @PERIODO AND O.NUM_DOC > 0) M
    ON M.Tipo = R.Tipo AND M.TipoSAT IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(R.Condicion, ','))
   AND (R.TipoRegimen IS NULL OR M.TipoRegimen IN (SELECT VALUE FROM DBO.UTILFN_SPLIT(R.TipoRegimen, ',')))
 WHERE R.NUM_DOC > 0 AND R.Activo = 'SI' AND NOT R.Condicion IS NULL
 GROUP BY R.Clave, R.Concepto, R.Padre
SELECT @ENC = ISNULL(MAX(CVE_ENC), 0), @DOC = ISNULL(MAX(ABS(NUM_DOC)), 0) FROM DetalleVisorNomina
INSERT INTO DetalleVisorNomina (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, Concepto, Clave, Dependencia, RFC, Periodo, Bitacora, Total, Enero, Febrero, Marzo, Abril, Mayo, Junio, Julio, Agosto, Septiembre, Octubre, Noviembre, Diciembre)
SELECT @ENC + ROW_NUMBER() OVER (ORDER BY R.Clave), @BLOQ, @DOC + ROW_NUMBER() OVER (ORDER BY R.Clave), GETDATE(), R.Concepto, CAST(R.Clave AS int), CAST(R.Padre AS int), @RFC, @PERIODO, @BITACORA,
       ISNULL((SELECT SUM(H.Total) FROM DetalleVisorNomina H WHERE H.Bitacora = @BITACORA AND H.Dependencia = CAST(R.Clave AS int)), 0), ISNULL((SELECT SUM(H.Enero) FROM DetalleVisorNomina H WHERE H.Bitacora = @BITACORA AND H.Dependencia = CAST(R.Clave AS int)), 0), ISNULL((SELECT SUM(H.Febrero) FROM DetalleVisorNomina H WHERE H.Bitacora = @BITACORA AND H.Dependencia = CAST(R.Clave AS int)), 0), ISNULL((SELECT SUM(H.Marzo) FROM DetalleVisorNomina H WHERE H.Bitacora = @BITACORA AND H.Dependencia = CAST(R.Clave AS int)), 0), ISNULL((SELECT SUM(H.Abril) FROM DetalleVisorNomina H WHERE H.Bitacora = @BITACORA AND H.Dependencia = CAST(R.Clave AS int)), 0), ISNULL((SELECT SUM(H.Mayo) FROM DetalleVisorNomina H WHERE H.Bitacora = @BITACORA AND H.Dependencia = CAST(R.Clave AS int)), 0), ISNULL((SELECT SUM(H.Junio) FROM DetalleVisorNomina H WHERE H.Bitacora = @BITACORA AND H.Dependencia = CAST(R.Clave AS int)), 0), ISNULL((SELECT SUM(H.Julio) FROM DetalleVisorNomina H WHERE H.Bitacora = @BITACORA AND H.Dependencia = CAST(R.Clave AS int)), 0), ISNULL((SELECT SUM(H.Agosto) FROM DetalleVisorNomina H WHERE H.Bitacora = @BITACORA AND H.Dependencia = CAST(R.Clave AS int)), 0), ISNULL((SELECT SUM(H.Septiembre) FROM DetalleVisorNomina H WHERE H.Bitacora = @BITACORA AND H.Dependencia = CAST(R.Clave AS int)), 0), ISNULL((SELECT SUM(H.Octubre) FROM DetalleVisorNomina H WHERE H.Bitacora = @BITACORA AND H.Dependencia = CAST(R.Clave AS int)), 0), ISNULL((SELECT SUM(H.Noviembre) FROM DetalleVisorNomina H WHERE H.Bitacora = @BITACORA AND H.Dependencia = CAST(R.Clave AS int)), 0), ISNULL((SELECT SUM(H.Diciembre) FROM DetalleVisorNomina H WHERE H.Bitacora = @BITACORA AND H.Dependencia = CAST(R.Clave AS int)), 0)
  FROM ReglasConceptosVisor R
 WHERE R.NUM_DOC > 0 AND R.Activo = 'SI' AND R.Condicion IS NULL
SELECT Clave, Concepto, Total FROM DetalleVisorNomina WHERE Bitacora = @BITACORA ORDER BY Clave
