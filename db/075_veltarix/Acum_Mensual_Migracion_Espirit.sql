-- Acum_Mensual_Migracion_Espirit (CLS_Acum_M_Espirit_DAL.GetAcumEspirit; migración Espirit - VeltaRix, xINC260010,
-- VeltaRix AAR): de los acumulados mensuales del proyecto Espirit ya copiados al book Acumulados Mensual_TMP
-- (dbAcum_M_Espirit) de la empresa @CLAVE_EMPRESA y el año @YEAR arma la hoja que importa xINC140010 (columnas de
-- TrabAcumuladosNomina; EMPRESA es el RFC de la empresa). Si el libro Condicionales para consultar (TRABACUM_M_CONSULT)
-- tiene renglones, sólo toma los conceptos que lista. Las Reglas conceptos (dbRulesConcepts, su detalle
-- dbRulesConceptsDet) juntan conceptos: cada regla es un concepto destino que suma (OPERACION 0) o resta (1) los
-- conceptos de su detalle, que dejan de ir solos salvo con CONSERVAR; los demás conceptos pasan tal cual. Sólo los
-- meses de @MESES (lista de nombres) llevan importe. El código reemplaza los marcadores antes de correrlo.
SELECT CLAVE_TRABAJADOR, RFC_TRABAJADOR, RFC_EMPRESA, ANIO, CLAVE_CONCEPTO, TIPO, DESCRIPCION, REFERENCIA_SAT, Enero, Febrero, Marzo, Abril, Mayo, Junio, Julio, Agosto, Septiembre, Octubre, Noviembre, Diciembre INTO #ORIGEN
  FROM dbAcum_M_Espirit
 WHERE NUM_DOC > 0 AND clave_empresa = '@CLAVE_EMPRESA' AND ANIO = @YEAR
   AND (NOT EXISTS (SELECT * FROM TRABACUM_M_CONSULT WHERE NUM_DOC > 0)
        OR CLAVE_CONCEPTO IN (SELECT Condicional FROM TRABACUM_M_CONSULT WHERE NUM_DOC > 0))
SELECT O.CLAVE_TRABAJADOR, O.RFC_TRABAJADOR, O.RFC_EMPRESA, O.ANIO, R.CLAVE_CONCEPTO, R.TIPO, MAX(R.CONCEPTO) AS DESCRIPCION, MAX(O.REFERENCIA_SAT) AS REFERENCIA_SAT,
       SUM(CASE WHEN D.OPERACION = 1 THEN -O.Enero ELSE O.Enero END) AS Enero, SUM(CASE WHEN D.OPERACION = 1 THEN -O.Febrero ELSE O.Febrero END) AS Febrero, SUM(CASE WHEN D.OPERACION = 1 THEN -O.Marzo ELSE O.Marzo END) AS Marzo, SUM(CASE WHEN D.OPERACION = 1 THEN -O.Abril ELSE O.Abril END) AS Abril, SUM(CASE WHEN D.OPERACION = 1 THEN -O.Mayo ELSE O.Mayo END) AS Mayo, SUM(CASE WHEN D.OPERACION = 1 THEN -O.Junio ELSE O.Junio END) AS Junio, SUM(CASE WHEN D.OPERACION = 1 THEN -O.Julio ELSE O.Julio END) AS Julio, SUM(CASE WHEN D.OPERACION = 1 THEN -O.Agosto ELSE O.Agosto END) AS Agosto, SUM(CASE WHEN D.OPERACION = 1 THEN -O.Septiembre ELSE O.Septiembre END) AS Septiembre, SUM(CASE WHEN D.OPERACION = 1 THEN -O.Octubre ELSE O.Octubre END) AS Octubre, SUM(CASE WHEN D.OPERACION = 1 THEN -O.Noviembre ELSE O.Noviembre END) AS Noviembre, SUM(CASE WHEN D.OPERACION = 1 THEN -O.Diciembre ELSE O.Diciembre END) AS Diciembre INTO #REGLAS
  FROM #ORIGEN O
  JOIN dbRulesConceptsDet D ON D.CLAVE_CONCEPTO_DET = O.CLAVE_CONCEPTO AND D.TIPO_DET = O.TIPO AND D.NUM_DOC > 0
  JOIN dbRulesConcepts R ON R.NUM_DOC = D.NUM_DOC
 GROUP BY O.CLAVE_TRABAJADOR, O.RFC_TRABAJADOR, O.RFC_EMPRESA, O.ANIO, R.CLAVE_CONCEPTO, R.TIPO
SELECT CLAVE_TRABAJADOR, RFC_TRABAJADOR, RFC_EMPRESA AS EMPRESA, ANIO, CLAVE_CONCEPTO, TIPO, REFERENCIA_SAT AS CLAVE_SAT, DESCRIPCION,
       CASE WHEN 'Enero' IN (SELECT VALUE FROM DBO.UTILFN_SPLIT('@MESES', ',')) THEN Enero ELSE 0 END AS ENERO,
       CASE WHEN 'Febrero' IN (SELECT VALUE FROM DBO.UTILFN_SPLIT('@MESES', ',')) THEN Febrero ELSE 0 END AS FEBRERO,
       CASE WHEN 'Marzo' IN (SELECT VALUE FROM DBO.UTILFN_SPLIT('@MESES', ',')) THEN Marzo ELSE 0 END AS MARZO,
       CASE WHEN 'Abril' IN (SELECT VALUE FROM DBO.UTILFN_SPLIT('@MESES', ',')) THEN Abril ELSE 0 END AS ABRIL,
       CASE WHEN 'Mayo' IN (SELECT VALUE FROM DBO.UTILFN_SPLIT('@MESES', ',')) THEN Mayo ELSE 0 END AS MAYO,
       CASE WHEN 'Junio' IN (SELECT VALUE FROM DBO.UTILFN_SPLIT('@MESES', ',')) THEN Junio ELSE 0 END AS JUNIO,
       CASE WHEN 'Julio' IN (SELECT VALUE FROM DBO.UTILFN_SPLIT('@MESES', ',')) THEN Julio ELSE 0 END AS JULIO,
       CASE WHEN 'Agosto' IN (SELECT VALUE FROM DBO.UTILFN_SPLIT('@MESES', ',')) THEN Agosto ELSE 0 END AS AGOSTO,
       CASE WHEN 'Septiembre' IN (SELECT VALUE FROM DBO.UTILFN_SPLIT('@MESES', ',')) THEN Septiembre ELSE 0 END AS SEPTIEMBRE,
       CASE WHEN 'Octubre' IN (SELECT VALUE FROM DBO.UTILFN_SPLIT('@MESES', ',')) THEN Octubre ELSE 0 END AS OCTUBRE,
       CASE WHEN 'Noviembre' IN (SELECT VALUE FROM DBO.UTILFN_SPLIT('@MESES', ',')) THEN Noviembre ELSE 0 END AS NOVIEMBRE,
       CASE WHEN 'Diciembre' IN (SELECT VALUE FROM DBO.UTILFN_SPLIT('@MESES', ',')) THEN Diciembre ELSE 0 END AS DICIEMBRE
  FROM (SELECT CLAVE_TRABAJADOR, RFC_TRABAJADOR, RFC_EMPRESA, ANIO, CLAVE_CONCEPTO, TIPO, DESCRIPCION, REFERENCIA_SAT, Enero, Febrero, Marzo, Abril, Mayo, Junio, Julio, Agosto, Septiembre, Octubre, Noviembre, Diciembre FROM #ORIGEN O
         WHERE NOT EXISTS (SELECT * FROM dbRulesConceptsDet D WHERE D.CLAVE_CONCEPTO_DET = O.CLAVE_CONCEPTO AND D.TIPO_DET = O.TIPO AND D.NUM_DOC > 0 AND ISNULL(D.CONSERVAR, 0) = 0)
        UNION ALL SELECT CLAVE_TRABAJADOR, RFC_TRABAJADOR, RFC_EMPRESA, ANIO, CLAVE_CONCEPTO, TIPO, DESCRIPCION, REFERENCIA_SAT, Enero, Febrero, Marzo, Abril, Mayo, Junio, Julio, Agosto, Septiembre, Octubre, Noviembre, Diciembre FROM #REGLAS) X
 ORDER BY CLAVE_TRABAJADOR, TIPO, CLAVE_CONCEPTO
DROP TABLE #ORIGEN
DROP TABLE #REGLAS
