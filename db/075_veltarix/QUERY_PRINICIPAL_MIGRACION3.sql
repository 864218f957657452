-- SP_PROCESSMIGRATE (CLS_ImportINomina_DAL.CreateProcedureImport; lo corre usp_RPT_IMPORTNOMINAMAX al importar):
-- pasa los recibos de los books de carga (ReciboNomina, ComplementoNomina, sus percepciones, deducciones, otros
-- pagos, incapacidades y NominaXml) a los books importados (_INV) con folios nuevos, sin perder a qué recibo y a
-- qué complemento apunta cada renglón. Luego rehace los acumulados mensuales de lo importado (book Acumulados Mensual
-- Norberia, dbNorberiaAcum_M, y su copia dbINVERTACUM_M que la confronta resta; de ellos los bimestrales y el anual,
-- dbNorberiaAcum_B y _A) de cada trabajador, empresa (la del
-- RFC emisor) y año que trae la carga: P percepciones (gravado + exento), D deducciones, O otros pagos, por clave de
-- concepto con su tipo SAT, en el mes de la fecha de pago, sin los recibos cancelados; el concepto que el catálogo
-- (dbENC49) no tiene se da de alta y el que no tiene REFERENCIA_SAT toma la del recibo. Regresa Res = '1'.
CREATE PROCEDURE SP_PROCESSMIGRATE
AS
BEGIN
    DECLARE @R int, @RE int, @RB int, @C int, @CE int, @CB int, @P int, @PE int, @PB int, @D int, @DE int, @DB int, @O int, @OE int, @OB int, @I int, @IE int, @IB int, @X int, @XE int, @XB int
    SELECT @R = ISNULL(MAX(NUM_DOC), 0), @RE = ISNULL(MAX(CVE_ENC), 0) FROM ReciboNomina_INV
    SELECT @RB = CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = 'ReciboNomina_INV'
    SELECT @C = ISNULL(MAX(NUM_DOC), 0), @CE = ISNULL(MAX(CVE_ENC), 0) FROM ComplementoNomina_INV
    SELECT @CB = CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = 'ComplementoNomina_INV'
    SELECT @P = ISNULL(MAX(NUM_DOC), 0), @PE = ISNULL(MAX(CVE_ENC), 0) FROM PercepcionesNomina_INV
    SELECT @PB = CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = 'PercepcionesNomina_INV'
    SELECT @D = ISNULL(MAX(NUM_DOC), 0), @DE = ISNULL(MAX(CVE_ENC), 0) FROM DeduccionesNomina_INV
    SELECT @DB = CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = 'DeduccionesNomina_INV'
    SELECT @O = ISNULL(MAX(NUM_DOC), 0), @OE = ISNULL(MAX(CVE_ENC), 0) FROM OtrosPagosNomina_INV
    SELECT @OB = CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = 'OtrosPagosNomina_INV'
    SELECT @I = ISNULL(MAX(NUM_DOC), 0), @IE = ISNULL(MAX(CVE_ENC), 0) FROM IncapacidadesNomina_INV
    SELECT @IB = CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = 'IncapacidadesNomina_INV'
    SELECT @X = ISNULL(MAX(NUM_DOC), 0), @XE = ISNULL(MAX(CVE_ENC), 0) FROM NominaXml_INV
    SELECT @XB = CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = 'NominaXml_INV'
    INSERT INTO ReciboNomina_INV (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, Version, Serie, Folio, Fecha, UUID, SATSello, NoCertificado, FechaTimbrado, Subtotal, Descuento, Total, Moneda, TipodeCambio, TipoComprobante, MetodoPago, LugarExpedicion, TipoRelacion, CfdiRelacionadoUUID, EmisorRFC, EmisorRazonSocial, RegimenFiscal, ReceptorRFC, Nombre, SNombre, ApellidoP, ApellidoM, UsoCFDI, ClaveProdServ, Cantidad, ClaveUnidad, Descripcion, ValorUnitario, Importe, Cancelado, FechaCancelacion)
    SELECT CVE_ENC + @RE, @RB, NUM_DOC + @R, GETDATE(), USUARIO, Version, Serie, Folio, Fecha, UUID, SATSello, NoCertificado, FechaTimbrado, Subtotal, Descuento, Total, Moneda, TipodeCambio, TipoComprobante, MetodoPago, LugarExpedicion, TipoRelacion, CfdiRelacionadoUUID, EmisorRFC, EmisorRazonSocial, RegimenFiscal, ReceptorRFC, Nombre, SNombre, ApellidoP, ApellidoM, UsoCFDI, ClaveProdServ, Cantidad, ClaveUnidad, Descripcion, ValorUnitario, Importe, Cancelado, FechaCancelacion
      FROM ReciboNomina
    INSERT INTO ComplementoNomina_INV (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, IdReciboNomina, Version, TipoNomina, FechaPago, FechaInicialPago, FechaFinalPago, NumDiasPagados, TotalPercepciones, TotalDeducciones, TotalOtrosPagos, Curp, TipoContrato, Sindicalizado, TipoJornada, TipoRegimen, NumEmpleado, Departamento, Puesto, PeriodicidadPago, ClaveEntFed, NumSeguridadSocial, Antiguedad, FechaInicioRelLaboral, RiesgoPuesto, SalarioBaseCotApor, SalarioDiarioIntegrado, RegistroPatronal, Banco, CuentaBancaria)
    SELECT CVE_ENC + @CE, @CB, NUM_DOC + @C, GETDATE(), USUARIO, CAST(IdReciboNomina AS int) + @R, Version, TipoNomina, FechaPago, FechaInicialPago, FechaFinalPago, NumDiasPagados, TotalPercepciones, TotalDeducciones, TotalOtrosPagos, Curp, TipoContrato, Sindicalizado, TipoJornada, TipoRegimen, NumEmpleado, Departamento, Puesto, PeriodicidadPago, ClaveEntFed, NumSeguridadSocial, Antiguedad, FechaInicioRelLaboral, RiesgoPuesto, SalarioBaseCotApor, SalarioDiarioIntegrado, RegistroPatronal, Banco, CuentaBancaria
      FROM ComplementoNomina
    INSERT INTO PercepcionesNomina_INV (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, IdComplementoNomina, TipoPercepcion, Clave, Concepto, ImporteExento, ImporteGravado, TotalSueldos, TotalGravado, TotalExento)
    SELECT CVE_ENC + @PE, @PB, NUM_DOC + @P, GETDATE(), USUARIO, CAST(IdComplementoNomina AS int) + @C, TipoPercepcion, Clave, Concepto, ImporteExento, ImporteGravado, TotalSueldos, TotalGravado, TotalExento
      FROM PercepcionesNomina
    INSERT INTO DeduccionesNomina_INV (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, IdComplementoNomina, TotalImpuestosRetenidos, TotalOtrasDeducciones, TipoDeduccion, Clave, Concepto, Importe)
    SELECT CVE_ENC + @DE, @DB, NUM_DOC + @D, GETDATE(), USUARIO, CAST(IdComplementoNomina AS int) + @C, TotalImpuestosRetenidos, TotalOtrasDeducciones, TipoDeduccion, Clave, Concepto, Importe
      FROM DeduccionesNomina
    INSERT INTO OtrosPagosNomina_INV (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, IdComplementoNomina, TipoOtroPago, Clave, Concepto, Importe, SubsidioCausado)
    SELECT CVE_ENC + @OE, @OB, NUM_DOC + @O, GETDATE(), USUARIO, CAST(IdComplementoNomina AS int) + @C, TipoOtroPago, Clave, Concepto, Importe, SubsidioCausado
      FROM OtrosPagosNomina
    INSERT INTO IncapacidadesNomina_INV (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, IdComplementoNomina, TipoIncapacidad, DiasIncapacidad, ImporteMonetario)
    SELECT CVE_ENC + @IE, @IB, NUM_DOC + @I, GETDATE(), USUARIO, CAST(IdComplementoNomina AS int) + @C, TipoIncapacidad, DiasIncapacidad, ImporteMonetario
      FROM IncapacidadesNomina
    INSERT INTO NominaXml_INV (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, IdReciboNomina, EmisorRFC, UUID, XmlSat, Cancelado, FechaCancelacion)
    SELECT CVE_ENC + @XE, @XB, NUM_DOC + @X, GETDATE(), USUARIO, CAST(IdReciboNomina AS int) + @R, EmisorRFC, UUID, XmlSat, Cancelado, FechaCancelacion
      FROM NominaXml
    UPDATE dbCONF_BLOQ SET FOL_ACT = (SELECT ISNULL(MAX(NUM_DOC), 0) FROM ReciboNomina_INV) WHERE CVE_BLOQ = @RB
    UPDATE dbCONF_BLOQ SET FOL_ACT = (SELECT ISNULL(MAX(NUM_DOC), 0) FROM ComplementoNomina_INV) WHERE CVE_BLOQ = @CB
    UPDATE dbCONF_BLOQ SET FOL_ACT = (SELECT ISNULL(MAX(NUM_DOC), 0) FROM PercepcionesNomina_INV) WHERE CVE_BLOQ = @PB
    UPDATE dbCONF_BLOQ SET FOL_ACT = (SELECT ISNULL(MAX(NUM_DOC), 0) FROM DeduccionesNomina_INV) WHERE CVE_BLOQ = @DB
    UPDATE dbCONF_BLOQ SET FOL_ACT = (SELECT ISNULL(MAX(NUM_DOC), 0) FROM OtrosPagosNomina_INV) WHERE CVE_BLOQ = @OB
    UPDATE dbCONF_BLOQ SET FOL_ACT = (SELECT ISNULL(MAX(NUM_DOC), 0) FROM IncapacidadesNomina_INV) WHERE CVE_BLOQ = @IB
    UPDATE dbCONF_BLOQ SET FOL_ACT = (SELECT ISNULL(MAX(NUM_DOC), 0) FROM NominaXml_INV) WHERE CVE_BLOQ = @XB
    DECLARE @NE int, @NB int, @KE int
    SELECT DISTINCT E.cve153 AS Empresa, C.NumEmpleado AS Trabajador, YEAR(C.FechaPago) AS Anio INTO #LOTE
      FROM ComplementoNomina C JOIN ReciboNomina R ON R.NUM_DOC = CAST(C.IdReciboNomina AS int) JOIN dbENC102 E ON E.txt205 = R.EmisorRFC
    CREATE TABLE #MOV (Empresa nvarchar(16), Trabajador nvarchar(25), Anio int, Mes int, Concepto nvarchar(20), Descripcion nvarchar(250), Tipo nvarchar(1), ClaveSat nvarchar(20), Importe decimal(18,2))
    INSERT INTO #MOV SELECT L.Empresa, L.Trabajador, L.Anio, MONTH(C.FechaPago), X.Clave, MAX(X.Concepto), 'P', X.TipoPercepcion, SUM(X.ImporteGravado + X.ImporteExento)
      FROM PercepcionesNomina_INV X JOIN ComplementoNomina_INV C ON C.NUM_DOC = X.IdComplementoNomina JOIN ReciboNomina_INV R ON R.NUM_DOC = C.IdReciboNomina
      JOIN dbENC102 E ON E.txt205 = R.EmisorRFC JOIN #LOTE L ON L.Empresa = E.cve153 AND L.Trabajador = C.NumEmpleado AND L.Anio = YEAR(C.FechaPago)
     WHERE R.Cancelado = 0 AND X.NUM_DOC > 0 GROUP BY L.Empresa, L.Trabajador, L.Anio, MONTH(C.FechaPago), X.Clave, X.TipoPercepcion
    INSERT INTO #MOV SELECT L.Empresa, L.Trabajador, L.Anio, MONTH(C.FechaPago), X.Clave, MAX(X.Concepto), 'D', X.TipoDeduccion, SUM(X.Importe)
      FROM DeduccionesNomina_INV X JOIN ComplementoNomina_INV C ON C.NUM_DOC = X.IdComplementoNomina JOIN ReciboNomina_INV R ON R.NUM_DOC = C.IdReciboNomina
      JOIN dbENC102 E ON E.txt205 = R.EmisorRFC JOIN #LOTE L ON L.Empresa = E.cve153 AND L.Trabajador = C.NumEmpleado AND L.Anio = YEAR(C.FechaPago)
     WHERE R.Cancelado = 0 AND X.NUM_DOC > 0 GROUP BY L.Empresa, L.Trabajador, L.Anio, MONTH(C.FechaPago), X.Clave, X.TipoDeduccion
    INSERT INTO #MOV SELECT L.Empresa, L.Trabajador, L.Anio, MONTH(C.FechaPago), X.Clave, MAX(X.Concepto), 'O', X.TipoOtroPago, SUM(X.Importe)
      FROM OtrosPagosNomina_INV X JOIN ComplementoNomina_INV C ON C.NUM_DOC = X.IdComplementoNomina JOIN ReciboNomina_INV R ON R.NUM_DOC = C.IdReciboNomina
      JOIN dbENC102 E ON E.txt205 = R.EmisorRFC JOIN #LOTE L ON L.Empresa = E.cve153 AND L.Trabajador = C.NumEmpleado AND L.Anio = YEAR(C.FechaPago)
     WHERE R.Cancelado = 0 AND X.NUM_DOC > 0 GROUP BY L.Empresa, L.Trabajador, L.Anio, MONTH(C.FechaPago), X.Clave, X.TipoOtroPago
    SELECT @KE = ISNULL(MAX(CVE_ENC), 0) FROM dbENC49
    INSERT INTO dbENC49 (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, cve93, txt79, cve94, REFERENCIA_SAT)
    SELECT @KE + ROW_NUMBER() OVER (ORDER BY Tipo, Concepto), (SELECT CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = 'dbENC49'), @KE + ROW_NUMBER() OVER (ORDER BY Tipo, Concepto), GETDATE(), 'VELTARIX', Concepto, MAX(Descripcion), Tipo, MAX(ClaveSat)
      FROM #MOV WHERE NOT EXISTS (SELECT * FROM dbENC49 WHERE cve93 = #MOV.Concepto AND cve94 = #MOV.Tipo) GROUP BY Concepto, Tipo
    UPDATE dbENC49 SET REFERENCIA_SAT = (SELECT MAX(ClaveSat) FROM #MOV WHERE Concepto = dbENC49.cve93 AND Tipo = dbENC49.cve94)
     WHERE ISNULL(REFERENCIA_SAT, '') = '' AND EXISTS (SELECT * FROM #MOV WHERE Concepto = dbENC49.cve93 AND Tipo = dbENC49.cve94)
    DELETE FROM dbNorberiaAcum_M WHERE EXISTS (SELECT * FROM #LOTE L WHERE L.Empresa = dbNorberiaAcum_M.clave_empresa AND L.Trabajador = dbNorberiaAcum_M.CLAVE_TRABAJADOR AND L.Anio = dbNorberiaAcum_M.anio)
    DELETE FROM dbINVERTACUM_M WHERE EXISTS (SELECT * FROM #LOTE L WHERE L.Empresa = dbINVERTACUM_M.clave_empresa AND L.Trabajador = dbINVERTACUM_M.CLAVE_TRABAJADOR AND L.Anio = dbINVERTACUM_M.ANIO)
    SELECT @NB = CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = 'dbNorberiaAcum_M'
    SELECT @NE = ISNULL(MAX(CVE_ENC), 0) FROM dbNorberiaAcum_M
    INSERT INTO dbNorberiaAcum_M (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, CLAVE_TRABAJADOR, anio, CLAVE_CONCEPTO, clave_empresa, Enero, Febrero, Marzo, Abril, Mayo, Junio, Julio, Agosto, Septiembre, Octubre, Noviembre, Diciembre, Tipo, clave_sat)
    SELECT @NE + ROW_NUMBER() OVER (ORDER BY Empresa, Trabajador, Anio, Tipo, Concepto), @NB, @NE + ROW_NUMBER() OVER (ORDER BY Empresa, Trabajador, Anio, Tipo, Concepto), GETDATE(), 'VELTARIX', Trabajador, Anio, Concepto, Empresa,
           SUM(CASE WHEN Mes = 1 THEN Importe ELSE 0 END), SUM(CASE WHEN Mes = 2 THEN Importe ELSE 0 END), SUM(CASE WHEN Mes = 3 THEN Importe ELSE 0 END), SUM(CASE WHEN Mes = 4 THEN Importe ELSE 0 END), SUM(CASE WHEN Mes = 5 THEN Importe ELSE 0 END), SUM(CASE WHEN Mes = 6 THEN Importe ELSE 0 END), SUM(CASE WHEN Mes = 7 THEN Importe ELSE 0 END), SUM(CASE WHEN Mes = 8 THEN Importe ELSE 0 END), SUM(CASE WHEN Mes = 9 THEN Importe ELSE 0 END), SUM(CASE WHEN Mes = 10 THEN Importe ELSE 0 END), SUM(CASE WHEN Mes = 11 THEN Importe ELSE 0 END), SUM(CASE WHEN Mes = 12 THEN Importe ELSE 0 END), Tipo, ClaveSat
      FROM #MOV GROUP BY Empresa, Trabajador, Anio, Concepto, Tipo, ClaveSat
    INSERT INTO dbINVERTACUM_M (CLAVE_TRABAJADOR, clave_empresa, ANIO, CLAVE_CONCEPTO, Enero, Febrero, Marzo, Abril, Mayo, Junio, Julio, Agosto, Septiembre, Octubre, Noviembre, Diciembre, Tipo, clave_sat)
    SELECT CLAVE_TRABAJADOR, clave_empresa, anio, CLAVE_CONCEPTO, Enero, Febrero, Marzo, Abril, Mayo, Junio, Julio, Agosto, Septiembre, Octubre, Noviembre, Diciembre, Tipo, clave_sat FROM dbNorberiaAcum_M
     WHERE NUM_DOC > @NE
    UPDATE dbCONF_BLOQ SET FOL_ACT = (SELECT ISNULL(MAX(NUM_DOC), 0) FROM dbNorberiaAcum_M) WHERE CVE_BLOQ = @NB
    DELETE FROM dbNorberiaAcum_B WHERE EXISTS (SELECT * FROM #LOTE L WHERE L.Empresa = dbNorberiaAcum_B.clave_empresa AND L.Trabajador = dbNorberiaAcum_B.CLAVE_TRABAJADOR AND L.Anio = dbNorberiaAcum_B.anio)
    SELECT @KE = ISNULL(MAX(CVE_ENC), 0) FROM dbNorberiaAcum_B
    INSERT INTO dbNorberiaAcum_B (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, CLAVE_TRABAJADOR, anio, CLAVE_CONCEPTO, clave_empresa, Bimestre_1, Bimestre_2, Bimestre_3, Bimestre_4, Bimestre_5, Bimestre_6, Tipo, clave_sat)
    SELECT @KE + ROW_NUMBER() OVER (ORDER BY NUM_DOC), (SELECT CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = 'dbNorberiaAcum_B'), @KE + ROW_NUMBER() OVER (ORDER BY NUM_DOC), GETDATE(), 'VELTARIX', CLAVE_TRABAJADOR, anio, CLAVE_CONCEPTO, clave_empresa,
           Enero + Febrero, Marzo + Abril, Mayo + Junio, Julio + Agosto, Septiembre + Octubre, Noviembre + Diciembre, Tipo, clave_sat FROM dbNorberiaAcum_M WHERE NUM_DOC > @NE
    DELETE FROM dbNorberiaAcum_A WHERE EXISTS (SELECT * FROM #LOTE L WHERE L.Empresa = dbNorberiaAcum_A.clave_empresa AND L.Trabajador = dbNorberiaAcum_A.CLAVE_TRABAJADOR AND L.Anio = dbNorberiaAcum_A.anio)
    SELECT @KE = ISNULL(MAX(CVE_ENC), 0) FROM dbNorberiaAcum_A
    INSERT INTO dbNorberiaAcum_A (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, CLAVE_TRABAJADOR, anio, CLAVE_CONCEPTO, clave_empresa, Anual, Tipo, clave_sat)
    SELECT @KE + ROW_NUMBER() OVER (ORDER BY NUM_DOC), (SELECT CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = 'dbNorberiaAcum_A'), @KE + ROW_NUMBER() OVER (ORDER BY NUM_DOC), GETDATE(), 'VELTARIX', CLAVE_TRABAJADOR, anio, CLAVE_CONCEPTO, clave_empresa,
           Enero + Febrero + Marzo + Abril + Mayo + Junio + Julio + Agosto + Septiembre + Octubre + Noviembre + Diciembre, Tipo, clave_sat FROM dbNorberiaAcum_M WHERE NUM_DOC > @NE
    DROP TABLE #MOV
    DROP TABLE #LOTE
    SELECT '1' AS Res
END
