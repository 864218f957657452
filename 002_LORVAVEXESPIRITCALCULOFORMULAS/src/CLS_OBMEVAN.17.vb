' Payroll formula routines, each given a worker, a period and the concept collection. They read
' earlier concept totals and rate rows from the shared MOD_TABLAS tables and gPARAMS02, and write
' results into the Total of concepts in that same collection. No method assigns its return value,
' so callers get Nothing and must read the collection instead. Provisions multiply a daily wage by
' a day count and a rate; PERC and DEDU then total the collection, and the CHEQ methods split PERC
' minus DEDU into payout concepts, so they must run after those totals. Each method catches any
' exception, shows it in a message box and returns.
Partial Public Class CLS_OBMEVAN : Implements I_FORMULARIO
    ''' <summary>
    ''' Computes several employer contribution parts, each a wage (the base unit, the wage above
    ''' three units, or SueldoIntegrado) times a day count times a percentage rate. It then writes
    ''' PROIV, PROCV and their sum with six other parts into PIMSP. Two day counts are used: cuota
    ''' fija, excedente, prestaciones and pensiones subtract only DINCAP days, while the risk, PIV,
    ''' nursery and CV parts subtract all DAUS days.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim cPeriodo As CLS_PERIODO
        Dim colConcepto As CLS_COLLECTION_CONCEPTOS
        Dim cTrabajador As CLS_TRABAJADORc
        Dim rows() As DataRow
        Dim drPorcIMSS As DataRow
        Dim dblUMA As Double
        Dim dblTopeUMA As Double
        Dim dblTresUMA As Double
        Dim dblCuotaFija As Double
        Dim dblExcedentePatronal As Double
        Dim dblPrestacionesDinero As Double
        Dim dblPensionesGastosMedicos As Double
        Dim dblInvalidezVida As Double
        Dim dblGuarderias As Double
        Dim dblIVST As Double
        Dim dblRetiro As Double
        Dim dblCesantiaVejez As Double
        Dim dblAportacionInfonavit As Double
        Dim dblProvisionCuotaFija As Double
        Dim dblProvisionExPatronal As Double
        Dim dblProvisionPrestDinero As Double
        Dim dblProvisionPensGastoMedico As Double
        Dim dblProvisionRiesgoTrabajo As Double
        Dim dblProvisionPIV As Double
        Dim dblProvisionGuarderias As Double
        Dim dblProvisionCesantiaVejez As Double
        Dim dblProvisionInfonavit As Double
        Dim lTrabajoNormales As Integer
        Dim lIncapacidadP100 As Integer
        Dim cRiesgoTrabajo As Double
        Dim intDiasMes As Integer
        Dim intDiasVacaciones As Integer
        Try
            cPeriodo = mPERIODO
            colConcepto = mCONCEPTOS
            cTrabajador = mTRABAJADOR
            ' The PIMSP concept's AplicaUma flag picks the base daily unit: UMA_Diario when it is
            ' "SI", otherwise SalarioMinimoDf. Every unit-based limit below scales from this
            ' value.
            dblUMA = IIf(colConcepto("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Workers whose SueldoIntegrado reaches 25 times the unit take the capped branches for
            ' PIV and CV; e.g. a unit of 100 gives a cap of 2500.
            dblTopeUMA = dblUMA * 25
            dblTresUMA = dblUMA * 3
            ' A period whose category starts with "S" counts one extra day in every day count
            ' below; any other category adds nothing.
            Dim intValido As Integer = IIf(Mid(cPeriodo.Categoria, 1, 1) = "S", 1, 0)
            intDiasMes = Date.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))
            ' Held at 0 in this method, so the vacation term in the day counts below never changes
            ' a result here.
            intDiasVacaciones = 0
            ' Rates are chosen by the period start date. If no row matches, every rate stays 0
            ' and every provision below comes out 0.
            rows = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & cPeriodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            ' Matching rows are sorted by FECHA descending, so rows(0) is the latest rate row
            ' dated on or before the period start.
            If rows.Length > 0 Then
                drPorcIMSS = rows(0)
                dblCuotaFija = drPorcIMSS("cfp")
                dblExcedentePatronal = drPorcIMSS("cpp")
                dblPrestacionesDinero = drPorcIMSS("pdp")
                dblPensionesGastosMedicos = drPorcIMSS("crpp")
                dblInvalidezVida = drPorcIMSS("ivp")
                dblGuarderias = drPorcIMSS("guard")
                dblIVST = drPorcIMSS("ivst")
                ' retiro, cvp and APINF may be null and then default to 0; the other rate columns
                ' are assigned directly.
                dblRetiro = IIf(Not IsDBNull(drPorcIMSS("retiro")), drPorcIMSS("retiro"), 0)
                dblCesantiaVejez = IIf(Not IsDBNull(drPorcIMSS("cvp")), drPorcIMSS("cvp"), 0)
                dblAportacionInfonavit = IIf(Not IsDBNull(drPorcIMSS("APINF")), drPorcIMSS("APINF"), 0)
            End If
            ' DAUS minus DINCAP. Added back to DINCAP below, it rebuilds DAUS: e.g. DAUS 3 and
            ' DINCAP 2 give 1 here, and subtracting (2 + 1) later removes all 3 absence days.
            lTrabajoNormales = colConcepto("DAUS").Total - colConcepto("DINCAP").Total
            lIncapacidadP100 = colConcepto("DINCAP").Total
            ' The first registration row for the worker's Clave supplies the work-risk percentage;
            ' a worker with no row gets 0 and therefore a zero risk provision.
            rows = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rows.Length > 0 Then
                drPorcIMSS = rows(0)
                cRiesgoTrabajo = drPorcIMSS("RIESGO_TRABAJO")
            Else
                cRiesgoTrabajo = 0
            End If
            ' Example: unit 100, Dias 15, an "S" period and DINCAP 2 give 15 + 1 + 0 - 2 = 14
            ' days, so a cfp rate of 20 yields 100 * 14 * 0.20 = 280.
            dblProvisionCuotaFija = dblUMA * (cPeriodo.Dias + intValido + intDiasVacaciones - lIncapacidadP100) * (dblCuotaFija / 100)
            ' Only the part of the wage above three units is charged: SueldoIntegrado 400 with
            ' unit 100 charges 100 per day, and a wage at or below 300 gives 0.
            If mTRABAJADOR.SueldoIntegrado > dblTresUMA Then
                dblProvisionExPatronal = (mTRABAJADOR.SueldoIntegrado - dblTresUMA) * (cPeriodo.Dias + intValido + intDiasVacaciones - lIncapacidadP100) * (dblExcedentePatronal / 100)
            Else
                dblProvisionExPatronal = 0
            End If
            dblProvisionPrestDinero = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + intValido + intDiasVacaciones - lIncapacidadP100) * (dblPrestacionesDinero / 100)
            dblProvisionPensGastoMedico = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + intValido + intDiasVacaciones - lIncapacidadP100) * (dblPensionesGastosMedicos / 100)
            ' This part and the ones after it subtract DAUS in full. With Dias 15, an "S" period
            ' and DAUS 3 the count is 13, so SueldoIntegrado 400 and a risk rate of 1.5 give 400 *
            ' 13 * 0.015 = 78.
            dblProvisionRiesgoTrabajo = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + intValido + intDiasVacaciones - (lIncapacidadP100 + lTrabajoNormales)) * (cRiesgoTrabajo / 100)
            ' At or above the 25-unit cap, the wage is replaced by the unit times the ivst column
            ' value; below it, the worker's own SueldoIntegrado is used.
            If mTRABAJADOR.SueldoIntegrado >= dblTopeUMA Then
                dblProvisionPIV = dblUMA * dblIVST * (cPeriodo.Dias + intValido - (lIncapacidadP100 + lTrabajoNormales)) * (dblInvalidezVida / 100)
            Else
                dblProvisionPIV = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + intValido + intDiasVacaciones - (lIncapacidadP100 + lTrabajoNormales)) * (dblInvalidezVida / 100)
            End If
            dblProvisionGuarderias = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + intValido + intDiasVacaciones - (lIncapacidadP100 + lTrabajoNormales)) * (dblGuarderias / 100)
            ' Same cap test as PIV: the cvp rate applies to the unit times ivst when capped,
            ' otherwise to SueldoIntegrado.
            If mTRABAJADOR.SueldoIntegrado >= dblTopeUMA Then
                dblProvisionCesantiaVejez = dblUMA * dblIVST * (cPeriodo.Dias + intValido + intDiasVacaciones - (lIncapacidadP100 + lTrabajoNormales)) * (dblCesantiaVejez / 100)
                dblProvisionInfonavit = dblUMA * dblIVST * (colConcepto("DNOM").Total + colConcepto("SEPD").Total + colConcepto("DPEND").Total + intDiasVacaciones) * (dblAportacionInfonavit / 100)
            Else
                dblProvisionCesantiaVejez = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + intValido + intDiasVacaciones - (lIncapacidadP100 + lTrabajoNormales)) * (dblCesantiaVejez / 100)
                dblProvisionInfonavit = mTRABAJADOR.SueldoIntegrado * (colConcepto("DNOM").Total + colConcepto("SEPD").Total + colConcepto("DPEND").Total + intDiasVacaciones) * (dblAportacionInfonavit / 100)
            End If
            ' Only these two parts are kept as separate concepts; the other parts reach the
            ' collection only through the PIMSP sum.
            colConcepto("PROIV").Total = dblProvisionPIV
            colConcepto("PROCV").Total = dblProvisionCesantiaVejez
            ' Sum of the eight parts computed above. PIMSP is the last write, so if any earlier
            ' step fails it keeps its previous value.
            colConcepto("PIMSP").Total =
                dblProvisionCuotaFija +
                dblProvisionExPatronal +
                dblProvisionPrestDinero +
                dblProvisionPensGastoMedico +
                dblProvisionRiesgoTrabajo +
                dblProvisionPIV +
                dblProvisionGuarderias +
                dblProvisionCesantiaVejez
        Catch ex As Exception
            ' The message names this method; any total already assigned before the failure stays
            ' in the collection.
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets PINFP to 5 percent of SueldoIntegrado over the period's days plus the extra days, minus
    ''' every DAUS day.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim colCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cPeriodo As CLS_PERIODO = mPERIODO
            Dim intDiasAusentismos As Integer
            Dim intValido As Integer = IIf(Mid(cPeriodo.Categoria, 1, 1) = "S", 1, 0)
            Dim intDiasMes As Integer = Date.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))
            Dim intDiasVacaciones = 0
            ' One extra day is granted only when all five tests hold: a 31-day month at the period
            ' start, a category starting with "Q", a month-end period, a worker type starting with
            ' "C", and PagoConfianza set. And evaluates every operand, so TipoTrabajador is read
            ' even when an earlier test fails.
            If intDiasMes = 31 And Mid(cPeriodo.Categoria, 1, 1) = "Q" And cPeriodo.IsMesFin = True And Mid(cTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                intDiasVacaciones = 1
            End If
            ' Example: SueldoIntegrado 400, Dias 15, a "Q" period that gets the extra day and DAUS
            ' 0 give 400 * 16 * 0.05 = 320.
            intDiasAusentismos = colCONCEPTO("DAUS").Total
            '### INFONAVIT    5%
            colCONCEPTO("PINFP").Total = cTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + intValido + intDiasVacaciones - intDiasAusentismos) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Provisions the year-end bonus share for DNOM plus DPEND days, using the worker type's
    ''' seniority row. Unlike AGUI, it counts neither SEPD days nor the extra day.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rows() As DataRow
        Dim cColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim lAntiguedad As Integer
        Dim lDiasAguinaldo As Integer
        Dim dblValorAguinaldo As Double
        Try
            cColConceptos = mCONCEPTOS
            ' Completed years plus one. Hiring in December with a period ending the next
            ' January gives 0 + 1 = 1.
            lAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Matches the trimmed TipoTrabajador against CLAVE_FACTOR and the seniority year
            ' against antiguedad, compared as quoted text; only the first matching row is read.
            rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & _
                                                        mTRABAJADOR.TipoTrabajador.Trim & _
                                                        "' AND antiguedad = '" & _
                                                        lAntiguedad & _
                                                        "'")
            If rows.Length > 0 Then
                lDiasAguinaldo = CInt(rows(0)("dias_aguinaldo"))
                ' The / operator returns a Double, so the day fraction is not truncated. E.g. 15
                ' bonus days, DNOM 15, DPEND 0 and SueldoDiario 300 give 15 / 365 * 15 * 300 ≈
                ' 184.93.
                dblValorAguinaldo = ((lDiasAguinaldo / 365) * (cColConceptos("DNOM").Total + cColConceptos("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            ' Written even when no row matched, so a missing seniority row sets PROAG to 0 rather
            ' than leaving an earlier value.
            cColConceptos("PROAG").Total = dblValorAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same bonus formula as PROAG, but written to AGUI and counting SEPD days and the possible
    ''' extra day as well.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rows() As DataRow
        Dim cColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim cTrabajador As CLS_TRABAJADORc
        Dim cPeriodo As CLS_PERIODO
        Dim lAntiguedad As Integer
        Dim lDiasAguinaldo As Integer
        Dim dblValorAguinaldo As Double
        Try
            cColConceptos = mCONCEPTOS
            cTrabajador = mTRABAJADOR
            cPeriodo = mPERIODO
            Dim intValido As Integer = IIf(Mid(cPeriodo.Categoria, 1, 1) = "S", 1, 0)
            Dim intDiasMes As Integer = Date.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))
            Dim intDiasVacaciones = 0
            ' Same five-condition extra-day test as in PINFP.
            If intDiasMes = 31 And Mid(cPeriodo.Categoria, 1, 1) = "Q" And cPeriodo.IsMesFin = True And Mid(cTrabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                intDiasVacaciones = 1
            End If
            lAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & _
                                                        mTRABAJADOR.TipoTrabajador.Trim & _
                                                        "' AND antiguedad = '" & _
                                                        lAntiguedad & _
                                                        "'")
            If rows.Length > 0 Then
                lDiasAguinaldo = CInt(rows(0)("dias_aguinaldo"))
                ' Example: 15 bonus days, DNOM 14, SEPD 1, DPEND 0, one extra day and SueldoDiario
                ' 300 give 15 / 365 * 16 * 300 ≈ 197.26.
                dblValorAguinaldo = ((lDiasAguinaldo / 365) * (cColConceptos("DNOM").Total + cColConceptos("SEPD").Total + cColConceptos("DPEND").Total + intDiasVacaciones)) * mTRABAJADOR.SueldoDiario
            End If
            ' As with PROAG, a missing seniority row writes 0.
            cColConceptos("AGUI").Total = dblValorAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation provision with the same shape as AGUI, but it reads dias_vacaciones from the row,
    ''' so the variables named for the bonus hold vacation days here. The result goes to PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rows() As DataRow
        Dim cColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim cTrabajador As CLS_TRABAJADORc
        Dim cPeriodo As CLS_PERIODO
        Dim lAntiguedad As Integer
        Dim lDiasAguinaldo As Integer
        Dim dblValorAguinaldo As Double
        Try
            cColConceptos = mCONCEPTOS
            cTrabajador = mTRABAJADOR
            cPeriodo = mPERIODO
            Dim intValido As Integer = IIf(Mid(cPeriodo.Categoria, 1, 1) = "S", 1, 0)
            Dim intDiasMes As Integer = Date.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))
            Dim intDiasVacaciones = 0
            If intDiasMes = 31 And Mid(cPeriodo.Categoria, 1, 1) = "Q" And cPeriodo.IsMesFin = True And Mid(cTrabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                intDiasVacaciones = 1
            End If
            lAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & _
                                                        mTRABAJADOR.TipoTrabajador.Trim & _
                                                        "' AND antiguedad = '" & _
                                                        lAntiguedad & _
                                                        "'")
            If rows.Length > 0 Then
                lDiasAguinaldo = CInt(rows(0)("dias_vacaciones"))
                ' Example: 12 vacation days, 15 counted days and SueldoDiario 300 give 12 / 365 *
                ' 15 * 300 ≈ 147.95.
                dblValorAguinaldo = ((lDiasAguinaldo / 365) * (cColConceptos("DNOM").Total + cColConceptos("SEPD").Total + cColConceptos("DPEND").Total + intDiasVacaciones)) * mTRABAJADOR.SueldoDiario
            End If
            cColConceptos("PVAC").Total = dblValorAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium: the vacation-day share of wages, as in PVAC but without the extra day,
    ''' scaled by the row's porcentaje_prima percentage and written to PROPV.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rows() As DataRow
        Dim cColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim lAntiguedad As Integer
        Dim lDiasVacaciones As Integer
        Dim dblPorcentajePrima As Double
        Dim dblValorPriaVacaciones As Double
        Try
            cColConceptos = mCONCEPTOS
            Dim intValido As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            lAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & _
                                                        mTRABAJADOR.TipoTrabajador.Trim & _
                                                        "' AND antiguedad = '" & _
                                                        lAntiguedad & _
                                                        "'")
            If rows.Length > 0 Then
                lDiasVacaciones = CInt(rows(0)("dias_vacaciones"))
                dblPorcentajePrima = CDbl(rows(0)("porcentaje_prima"))
                ' Example: 12 vacation days, 15 counted days, SueldoDiario 300 and a 25 percent
                ' premium give 147.95 * 0.25 ≈ 36.99.
                dblValorPriaVacaciones = (((lDiasVacaciones) / 365) * (cColConceptos("DNOM").Total + cColConceptos("SEPD").Total + cColConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (dblPorcentajePrima / 100)
            End If
            ' A missing seniority row leaves the value at 0, and that 0 is still written.
            cColConceptos("PROPV").Total = dblValorPriaVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes SAR as a fixed 2 percent of SueldoIntegrado over the period's days plus extra days,
    ''' minus every DAUS day.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim cPeriodo As CLS_PERIODO
        Dim colConcepto As CLS_COLLECTION_CONCEPTOS
        Dim cTrabajador As CLS_TRABAJADORc
        Dim dblSAR As Double
        Const dblPorc As Double = 2
        Dim intDiasIEXP As Integer
        Try
            cPeriodo = mPERIODO
            colConcepto = mCONCEPTOS
            cTrabajador = mTRABAJADOR
            Dim intValido As Integer = IIf(Mid(cPeriodo.Categoria, 1, 1) = "S", 1, 0)
            Dim intDiasMes As Integer = Date.DaysInMonth(Year(cPeriodo.FechaInicial), Month(cPeriodo.FechaInicial))
            Dim intDiasVacaciones = 0
            If intDiasMes = 31 And Mid(cPeriodo.Categoria, 1, 1) = "Q" And cPeriodo.IsMesFin = True And Mid(cTrabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                intDiasVacaciones = 1
            End If
            intDiasIEXP = colConcepto("DAUS").Total
            ' Example: SueldoIntegrado 400, Dias 15, an "S" period, no extra day and DAUS 3 give
            ' 400 * 13 * 0.02 = 104.
            dblSAR = mTRABAJADOR.SueldoIntegrado * (cPeriodo.Dias + intValido + intDiasVacaciones - intDiasIEXP) * (dblPorc / 100)
            colConcepto("SAR").Total = dblSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker of type "SAB" in company "003" and branch
    ''' "043". For any other worker, AYDE is left as it was, not reset.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim cColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim cTrabajador As CLS_TRABAJADORc
        Try
            cColConceptos = mCONCEPTOS
            cTrabajador = mTRABAJADOR
            If cTrabajador.Activo = True Then
                If cTrabajador.TipoTrabajador.Trim() = "SAB" Then
                    If cTrabajador.ClaveCompania.Trim() = "003" And cTrabajador.ClaveSucursal.Trim() = "043" Then
                        cColConceptos("AYDE").Total = 210
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds PERC and NOGR on each call. PERC sums every "P" concept flagged Totaliza, and NOGR
    ''' sums every "P" concept whose ClaseCon is "AJUSTE". The two tests are independent, so one
    ''' concept can count in both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim cCon As CLS_CONCEPTO
        Try
            ' Zeroing first keeps a repeated call from adding onto the previous totals.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each cCon In mCONCEPTOS
                If cCon.TipoConcepto.Trim = "P" And cCon.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += cCon.Total
                End If
                If cCon.TipoConcepto.Trim = "P" And cCon.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += cCon.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds DEDU as the sum of every "D" concept flagged Totaliza, zeroed first so repeated
    ''' calls do not accumulate.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim cCon As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each cCon In mCONCEPTOS
                If cCon.TipoConcepto.Trim = "D" And cCon.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += cCon.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Places net pay into the payout concept for the worker's payment type. Net is PERC minus DEDU
    ''' as already stored, so those totals must be computed first.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim colConcepto As CLS_COLLECTION_CONCEPTOS
        Dim dblNeto As Double
        Try
            colConcepto = mCONCEPTOS
            dblNeto = colConcepto("PERC").Total - colConcepto("DEDU").Total
            ' All three payout concepts are cleared before one is set, so a changed payment type
            ' leaves no stale amount. A TipoPago other than the three names leaves all three at 0.
            colConcepto("CHEQ").Total = 0
            colConcepto("TOTA").Total = 0
            colConcepto("TARJ").Total = 0
            ' Compared after trimming and upper-casing, so "tarjeta " matches; a negative net is
            ' stored unchanged.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                colConcepto("TARJ").Total = dblNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                colConcepto("CHEQ").Total = dblNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                colConcepto("TOTA").Total = dblNeto
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same payout split as the method above, preceded by an overdraft step whenever deductions
    ''' exist.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim colConcepto As CLS_COLLECTION_CONCEPTOS
        Dim cTrabajador As CLS_TRABAJADORc
        Dim cPeriodo As CLS_PERIODO
        Dim lValor As Integer
        Dim dblNeto As Double
        Try
            colConcepto = mCONCEPTOS
            cTrabajador = mTRABAJADOR
            cPeriodo = mPERIODO

            dblNeto = colConcepto("PERC").Total - colConcepto("DEDU").Total
            ' With DEDU at 0 the overdraft step is skipped and SGIRO keeps its prior value.
            ' Otherwise CreaSobreGiro receives the signed net, whether it is positive or negative.
            If colConcepto("DEDU").Total <> 0 Then
                lValor = CLS_CONCEPTO.CreaSobreGiro(cTrabajador.Clave.Trim(), cPeriodo.SecuenciaActual, dblNeto, cPeriodo.Clave.Trim())
                ' A shortfall is recorded as a positive amount: PERC 1000 and DEDU 1200 give net
                ' -200, so SGIRO is 200, while the payout concept below still receives -200.
                If dblNeto < 0 Then
                    Dim dblNeto2 As Double = (dblNeto * (-1))
                    colConcepto("SGIRO").Total = dblNeto2
                Else
                    colConcepto("SGIRO").Total = 0
                End If
            End If

            ' Cleared before one is set, exactly as in the method above.
            colConcepto("CHEQ").Total = 0
            colConcepto("TOTA").Total = 0
            colConcepto("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                colConcepto("TARJ").Total = dblNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                colConcepto("CHEQ").Total = dblNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                colConcepto("TOTA").Total = dblNeto
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque payment only, sets CHEQ1 to PERC minus the summed totals of concepts
    ''' "51", "59", "65" and "REDO". For other payment types, CHEQ1 is left untouched.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim colConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                colConceptos = mCONCEPTOS
                ' Example: PERC 5000, with those four concepts totalling 1200, gives CHEQ1 3800.
                colConceptos("CHEQ1").Total = colConceptos("PERC").Total - (colConceptos("51").Total + colConceptos("59").Total + colConceptos("65").Total + colConceptos("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
End Class
