-- SP_PROCESSMIGRATE (CLS_ImportINomina_DAL.CreateProcedureImport; lo corre usp_RPT_IMPORTNOMINAMAX al importar):
-- pasa los recibos de los books de carga (ReciboNomina, ComplementoNomina, sus percepciones, deducciones, otros
-- pagos, incapacidades y NominaXml) a los books importados (_INV) con folios nuevos, sin perder a qué recibo y a
-- qué complemento apunta cada renglón. Regresa Res = '1'.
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
    SELECT '1' AS Res
END
