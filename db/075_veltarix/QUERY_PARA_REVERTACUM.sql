-- REVERTACUMS (usp_RPT_REVERTACUMS; CLS_ImportCatalogoNomina_BAL.SustituirAcum, Sustituir Meses de xINC140010): antes de
-- importar, pone en cero en los acumulados mensuales (dbTrabAcum_M) los meses que trae la hoja cargada en
-- TrabAcumuladosNomina (el mes con importe distinto de cero) de cada trabajador, empresa (RFC o clave), año, concepto
-- y tipo; la importación los vuelve a sumar. Regresa Res = '1'.
SELECT ISNULL(E.cve153, T.EMPRESA) AS Empresa, T.CLAVE_TRABAJADOR AS Trabajador, CAST(T.ANIO AS int) AS Anio, T.CLAVE_CONCEPTO AS Concepto, T.TIPO AS Tipo,
       MAX(ISNULL(NULLIF(T.CLAVE_SAT, ''), C.REFERENCIA_SAT)) AS ClaveSat, SUM(T.ENERO) AS Enero, SUM(T.FEBRERO) AS Febrero, SUM(T.MARZO) AS Marzo, SUM(T.ABRIL) AS Abril, SUM(T.MAYO) AS Mayo, SUM(T.JUNIO) AS Junio, SUM(T.JULIO) AS Julio, SUM(T.AGOSTO) AS Agosto, SUM(T.SEPTIEMBRE) AS Septiembre, SUM(T.OCTUBRE) AS Octubre, SUM(T.NOVIEMBRE) AS Noviembre, SUM(T.DICIEMBRE) AS Diciembre
  INTO #ACUM
  FROM TrabAcumuladosNomina T LEFT JOIN dbENC102 E ON E.txt205 = T.EMPRESA
  LEFT JOIN dbENC49 C ON C.cve93 = T.CLAVE_CONCEPTO AND C.cve94 = T.TIPO
 WHERE T.NUM_DOC > 0
 GROUP BY ISNULL(E.cve153, T.EMPRESA), T.CLAVE_TRABAJADOR, CAST(T.ANIO AS int), T.CLAVE_CONCEPTO, T.TIPO
UPDATE dbTrabAcum_M SET Enero = CASE WHEN A.Enero <> 0 THEN 0 ELSE dbTrabAcum_M.Enero END, Febrero = CASE WHEN A.Febrero <> 0 THEN 0 ELSE dbTrabAcum_M.Febrero END, Marzo = CASE WHEN A.Marzo <> 0 THEN 0 ELSE dbTrabAcum_M.Marzo END, Abril = CASE WHEN A.Abril <> 0 THEN 0 ELSE dbTrabAcum_M.Abril END, Mayo = CASE WHEN A.Mayo <> 0 THEN 0 ELSE dbTrabAcum_M.Mayo END, Junio = CASE WHEN A.Junio <> 0 THEN 0 ELSE dbTrabAcum_M.Junio END, Julio = CASE WHEN A.Julio <> 0 THEN 0 ELSE dbTrabAcum_M.Julio END, Agosto = CASE WHEN A.Agosto <> 0 THEN 0 ELSE dbTrabAcum_M.Agosto END, Septiembre = CASE WHEN A.Septiembre <> 0 THEN 0 ELSE dbTrabAcum_M.Septiembre END, Octubre = CASE WHEN A.Octubre <> 0 THEN 0 ELSE dbTrabAcum_M.Octubre END, Noviembre = CASE WHEN A.Noviembre <> 0 THEN 0 ELSE dbTrabAcum_M.Noviembre END, Diciembre = CASE WHEN A.Diciembre <> 0 THEN 0 ELSE dbTrabAcum_M.Diciembre END, FHA_CAMBIO = GETDATE()
  FROM #ACUM A
 WHERE A.Empresa = dbTrabAcum_M.clave_empresa AND A.Trabajador = dbTrabAcum_M.CLAVE_TRABAJADOR AND A.Anio = dbTrabAcum_M.anio AND A.Concepto = dbTrabAcum_M.CLAVE_CONCEPTO AND A.Tipo = dbTrabAcum_M.Tipo
DROP TABLE #ACUM
SELECT '1' AS Res
