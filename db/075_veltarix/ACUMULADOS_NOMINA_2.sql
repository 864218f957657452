-- SP_PROCESSMIGRATENOMINA (CLS_ImportINomina_DAL.CreateProcedureImportAcumuladosNomina;
-- lo corre usp_RPT_IMPORTACUMULADOSNOMINA al importar los acumulados de nómina, pantalla xINC140010, VeltaRix AAE):
-- suma los acumulados del book de carga TrabAcumuladosNomina (uno por trabajador, empresa, año, concepto y tipo,
-- los meses de enero a diciembre) a los acumulados mensuales de la empresa
-- (dbTrabAcum_M; el renglón que no existe se da de alta, con la clave SAT de la hoja o la REFERENCIA_SAT del concepto)
-- y lleva a los bimestrales (dbTrabAcum_B) y al anual (dbTrabAcum_A) de esos renglones la suma de sus meses. La
-- empresa de la hoja es su RFC (dbENC102.txt205).
-- La carga inicial vacía antes los acumulados (LimpiarAcumuladosNomina); Sustituir Meses pone antes en cero los meses
-- que trae la hoja (REVERTACUMS) y Cancelar los resta (CANCELTRABACUM). Regresa Res = '1'.
CREATE PROCEDURE SP_PROCESSMIGRATENOMINA
AS
BEGIN
    SELECT E.cve153 AS Empresa, T.CLAVE_TRABAJADOR AS Trabajador, CAST(T.ANIO AS int) AS Anio, T.CLAVE_CONCEPTO AS Concepto, T.TIPO AS Tipo,
           MAX(ISNULL(NULLIF(T.CLAVE_SAT, ''), C.REFERENCIA_SAT)) AS ClaveSat, SUM(T.ENERO) AS Enero, SUM(T.FEBRERO) AS Febrero, SUM(T.MARZO) AS Marzo, SUM(T.ABRIL) AS Abril, SUM(T.MAYO) AS Mayo, SUM(T.JUNIO) AS Junio, SUM(T.JULIO) AS Julio, SUM(T.AGOSTO) AS Agosto, SUM(T.SEPTIEMBRE) AS Septiembre, SUM(T.OCTUBRE) AS Octubre, SUM(T.NOVIEMBRE) AS Noviembre, SUM(T.DICIEMBRE) AS Diciembre
      INTO #ACUM
      FROM TrabAcumuladosNomina T JOIN dbENC102 E ON E.txt205 = T.EMPRESA
      LEFT JOIN dbENC49 C ON C.cve93 = T.CLAVE_CONCEPTO AND C.cve94 = T.TIPO
     WHERE T.NUM_DOC > 0
     GROUP BY E.cve153, T.CLAVE_TRABAJADOR, CAST(T.ANIO AS int), T.CLAVE_CONCEPTO, T.TIPO
    UPDATE dbTrabAcum_M SET Enero = dbTrabAcum_M.Enero + A.Enero, Febrero = dbTrabAcum_M.Febrero + A.Febrero, Marzo = dbTrabAcum_M.Marzo + A.Marzo, Abril = dbTrabAcum_M.Abril + A.Abril, Mayo = dbTrabAcum_M.Mayo + A.Mayo, Junio = dbTrabAcum_M.Junio + A.Junio, Julio = dbTrabAcum_M.Julio + A.Julio, Agosto = dbTrabAcum_M.Agosto + A.Agosto, Septiembre = dbTrabAcum_M.Septiembre + A.Septiembre, Octubre = dbTrabAcum_M.Octubre + A.Octubre, Noviembre = dbTrabAcum_M.Noviembre + A.Noviembre, Diciembre = dbTrabAcum_M.Diciembre + A.Diciembre, FHA_CAMBIO = GETDATE()
      FROM #ACUM A
     WHERE A.Empresa = dbTrabAcum_M.clave_empresa AND A.Trabajador = dbTrabAcum_M.CLAVE_TRABAJADOR AND A.Anio = dbTrabAcum_M.anio AND A.Concepto = dbTrabAcum_M.CLAVE_CONCEPTO AND A.Tipo = dbTrabAcum_M.Tipo
    INSERT INTO dbTrabAcum_M (CLAVE_TRABAJADOR, clave_empresa, anio, CLAVE_CONCEPTO, Enero, Febrero, Marzo, Abril, Mayo, Junio, Julio, Agosto, Septiembre, Octubre, Noviembre, Diciembre, Tipo, clave_sat, FHA_ALTA, USUARIO)
    SELECT Trabajador, Empresa, Anio, Concepto, Enero, Febrero, Marzo, Abril, Mayo, Junio, Julio, Agosto, Septiembre, Octubre, Noviembre, Diciembre, Tipo, ClaveSat, GETDATE(), 'VELTARIX' FROM #ACUM A
     WHERE NOT EXISTS (SELECT * FROM dbTrabAcum_M WHERE A.Empresa = dbTrabAcum_M.clave_empresa AND A.Trabajador = dbTrabAcum_M.CLAVE_TRABAJADOR AND A.Anio = dbTrabAcum_M.anio AND A.Concepto = dbTrabAcum_M.CLAVE_CONCEPTO AND A.Tipo = dbTrabAcum_M.Tipo)
    UPDATE dbTrabAcum_B SET Bimestre_1 = M.Enero + M.Febrero, Bimestre_2 = M.Marzo + M.Abril, Bimestre_3 = M.Mayo + M.Junio, Bimestre_4 = M.Julio + M.Agosto, Bimestre_5 = M.Septiembre + M.Octubre, Bimestre_6 = M.Noviembre + M.Diciembre, FHA_CAMBIO = GETDATE()
      FROM #ACUM A JOIN dbTrabAcum_M M ON A.Empresa = M.clave_empresa AND A.Trabajador = M.CLAVE_TRABAJADOR AND A.Anio = M.anio AND A.Concepto = M.CLAVE_CONCEPTO AND A.Tipo = M.Tipo
     WHERE A.Empresa = dbTrabAcum_B.clave_empresa AND A.Trabajador = dbTrabAcum_B.CLAVE_TRABAJADOR AND A.Anio = dbTrabAcum_B.anio AND A.Concepto = dbTrabAcum_B.CLAVE_CONCEPTO AND A.Tipo = dbTrabAcum_B.Tipo
    INSERT INTO dbTrabAcum_B (CLAVE_TRABAJADOR, clave_empresa, anio, CLAVE_CONCEPTO, Bimestre_1, Bimestre_2, Bimestre_3, Bimestre_4, Bimestre_5, Bimestre_6, Tipo, clave_sat, FHA_ALTA, USUARIO)
    SELECT A.Trabajador, A.Empresa, A.Anio, A.Concepto, M.Enero + M.Febrero, M.Marzo + M.Abril, M.Mayo + M.Junio, M.Julio + M.Agosto, M.Septiembre + M.Octubre, M.Noviembre + M.Diciembre, A.Tipo, M.clave_sat, GETDATE(), 'VELTARIX'
      FROM #ACUM A JOIN dbTrabAcum_M M ON A.Empresa = M.clave_empresa AND A.Trabajador = M.CLAVE_TRABAJADOR AND A.Anio = M.anio AND A.Concepto = M.CLAVE_CONCEPTO AND A.Tipo = M.Tipo
     WHERE NOT EXISTS (SELECT * FROM dbTrabAcum_B WHERE A.Empresa = dbTrabAcum_B.clave_empresa AND A.Trabajador = dbTrabAcum_B.CLAVE_TRABAJADOR AND A.Anio = dbTrabAcum_B.anio AND A.Concepto = dbTrabAcum_B.CLAVE_CONCEPTO AND A.Tipo = dbTrabAcum_B.Tipo)
    UPDATE dbTrabAcum_A SET Anual = M.Enero + M.Febrero + M.Marzo + M.Abril + M.Mayo + M.Junio + M.Julio + M.Agosto + M.Septiembre + M.Octubre + M.Noviembre + M.Diciembre, FHA_CAMBIO = GETDATE()
      FROM #ACUM A JOIN dbTrabAcum_M M ON A.Empresa = M.clave_empresa AND A.Trabajador = M.CLAVE_TRABAJADOR AND A.Anio = M.anio AND A.Concepto = M.CLAVE_CONCEPTO AND A.Tipo = M.Tipo
     WHERE A.Empresa = dbTrabAcum_A.clave_empresa AND A.Trabajador = dbTrabAcum_A.CLAVE_TRABAJADOR AND A.Anio = dbTrabAcum_A.anio AND A.Concepto = dbTrabAcum_A.CLAVE_CONCEPTO AND A.Tipo = dbTrabAcum_A.Tipo
    INSERT INTO dbTrabAcum_A (CLAVE_TRABAJADOR, clave_empresa, anio, CLAVE_CONCEPTO, Anual, Tipo, clave_sat, FHA_ALTA, USUARIO)
    SELECT A.Trabajador, A.Empresa, A.Anio, A.Concepto, M.Enero + M.Febrero + M.Marzo + M.Abril + M.Mayo + M.Junio + M.Julio + M.Agosto + M.Septiembre + M.Octubre + M.Noviembre + M.Diciembre, A.Tipo, M.clave_sat, GETDATE(), 'VELTARIX'
      FROM #ACUM A JOIN dbTrabAcum_M M ON A.Empresa = M.clave_empresa AND A.Trabajador = M.CLAVE_TRABAJADOR AND A.Anio = M.anio AND A.Concepto = M.CLAVE_CONCEPTO AND A.Tipo = M.Tipo
     WHERE NOT EXISTS (SELECT * FROM dbTrabAcum_A WHERE A.Empresa = dbTrabAcum_A.clave_empresa AND A.Trabajador = dbTrabAcum_A.CLAVE_TRABAJADOR AND A.Anio = dbTrabAcum_A.anio AND A.Concepto = dbTrabAcum_A.CLAVE_CONCEPTO AND A.Tipo = dbTrabAcum_A.Tipo)
    DROP TABLE #ACUM
    SELECT '1' AS Res
END
