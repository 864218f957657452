' Computes payroll deduction concepts for one worker and one period, each function writing its
' result into the Total of a concept held in a collection keyed by string codes. Each function
' follows the same pattern: if the concept is marked Capturado, the captured value Cap1 (or Cap2)
' is used; otherwise the amount is derived from the worker, the period, the global parameters in
' gPARAMS02 and lookup tables. The functions return no value; results are passed on only through
' the shared concept collection. Some functions read Totals that others produce (55 reads 52, 66
' reads 56, 54 reads 42), so those producers must run first. Errors are shown in a MessageBox
' tagged with the function name.
Imports System.Windows.Forms
Partial Public Class CLS_ZENROZO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 52 and the part of it stored in 52A. Day counts come from the day concepts
    ''' DAUS, DINCAP, DIASM, DIAST, DVIG, DPEND, DVAC and SEPD, and from the monthly accumulations
    ''' in mANUALES, so all of these must already hold this period's values.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim cANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim dblUMA As Double
            Dim dblSMD As Double
            Dim intDiasDelMes As Int32
            Dim intDiasIncap As Int32
            Dim intIncapac As Int32
            Dim intFaltas As Int32
            Dim intTotalCot As Int32
            Dim intNominaIncapac As Int32
            Dim intNominaFaltas As Int32
            Dim intNominaTotalCot As Int32
            Dim intDiasPagoNoCot As Int32
            Dim intNominaDiasPagoNoCot As Int32
            Dim intDiasIV As Int32
            Dim intDiasCV As Int32
            Dim dblCapEnf As Double
            Dim dblAsegur As Double
            Dim dblCapInv As Double
            Dim dblGuarderia As Int32
            Dim dblESTANCIAS As Int32
            dblUMA = gPARAMS02.UMA_Diario
            dblSMD = gPARAMS02.UMA_Diario
            ' Days in the month of the period's start date. For example, a period starting in
            ' January gives 31, which is one of the conditions for the extra day further down.
            intDiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Monthly accumulated absence days minus the accumulated DINCAP, DIASM and DIAST days.
            intIncapac = cANUALES("DAUS").AcumuladoMensual
            intIncapac = intIncapac - (cANUALES("DINCAP").AcumuladoMensual + cANUALES("DIASM").AcumuladoMensual + cANUALES("DIAST").AcumuladoMensual)
            If intDiasIncap >= 7 Then
                intIncapac = intIncapac - 7
            Else
                intIncapac = 0
            End If


            ' The same net absence count, taken from this payroll's concepts. For example, DAUS 3
            ' and DINCAP 1 with the others at 0 gives 2.
            intNominaIncapac = cCONCEPTOS("DAUS").Total
            intNominaIncapac = intNominaIncapac - (cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total)
            intTotalCot = intNominaIncapac + intIncapac
            intTotalCot = CInt(IIf(intTotalCot < 0, 0, intTotalCot))

            ' Base day count for the period, summed from the valid, pending, vacation and SEPD day
            ' concepts.
            intNominaTotalCot = cCONCEPTOS("DVIG").Total + cCONCEPTOS("DPEND").Total + cCONCEPTOS("DVAC").Total + cCONCEPTOS("SEPD").Total


            intDiasPagoNoCot = 0
            ' Adds one day only when all of these hold: the month has 31 days, the period category
            ' starts with Q or M, the period closes the month, the worker's CategoriaFactor is
            ' "C", and PagoConfianza is on. d_56 repeats the same test for its own day count.
            If intDiasDelMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And oTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                intDiasPagoNoCot = 1
            End If
            With mCONCEPTOS("52")
                intNominaTotalCot = intNominaTotalCot + intDiasPagoNoCot
                ' Three of these counts equal the base days minus the DINCAP, DIASM and DIAST
                ' days. The IV and CV counts also subtract the payroll's net absences. For
                ' example, 15 base days, DINCAP 2 and 1 net absence give 13 for the first three
                ' and 12 for IV and CV.
                intNominaFaltas = (intNominaTotalCot - (cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total))
                intNominaDiasPagoNoCot = (intNominaTotalCot - (cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total))
                intFaltas = (intNominaTotalCot - (cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total))
                intDiasIV = intNominaTotalCot - intNominaIncapac - (cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total)
                intDiasCV = intNominaTotalCot - intNominaIncapac - (cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total)

                ' Negative day counts are clamped to 0, so no component below can come out
                ' negative from a negative day count.
                intNominaFaltas = CInt(IIf(intNominaFaltas < 0, 0, intNominaFaltas))
                intNominaDiasPagoNoCot = CInt(IIf(intNominaDiasPagoNoCot < 0, 0, intNominaDiasPagoNoCot))
                intFaltas = CInt(IIf(intFaltas < 0, 0, intFaltas))
                intDiasIV = CInt(IIf(intDiasIV < 0, 0, intDiasIV))
                intDiasCV = CInt(IIf(intDiasCV < 0, 0, intDiasCV))

                ' A captured amount replaces the whole calculation and leaves 52A untouched.
                If .Capturado Then
                    .Total = .Cap1
                Else

                    ' Below 1.0452 times SalarioMinimoDf (for example, 104.52 when that parameter
                    ' is 100), concept 52 is set to 0. Exit Try then skips everything else, so 52A
                    ' keeps whatever value it already had.
                    If oTrabajador.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                        cCONCEPTOS("52").Total = 0
                        Exit Try
                    End If

                    'Enfermedad y maternidad
                    Dim dblSBCCAB As Double
                    Dim diasVac As Double
                    Dim sbc As Double
                    Dim dblRCV As Double
                    Dim dblINFONAVIT As Double

                    Dim dCapEnf As Double
                    Dim dExcedentePat As Double
                    Dim dExcedenteObr As Double

                    Dim dRCVp_CF As Double
                    Dim dRCVp_CI As Double

                    diasVac = (cCONCEPTOS("DVAC").Total * cCONCEPTOS("21").Total + cCONCEPTOS("30").Total) / 365

                    'sueldos sobre comision
                    sbc = (cCONCEPTOS("10").Total + cCONCEPTOS("19").Total + cCONCEPTOS("18").Total + cCONCEPTOS("17").Total + cCONCEPTOS("45").Total) / intNominaTotalCot

                    ' The integrated daily wage is the base for every component below.
                    dblSBCCAB = oTrabajador.SueldoIntegrado

                    ' Rates come from the newest dbPORCIMSS row dated on or before the start of
                    ' the period. If no row matches, every percentage stays
                    ' 0 and every component below works out to 0.
                    Dim aPorcImss() As DataRow = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    Dim dr As DataRow

                    If aPorcImss.Length > 0 Then
                        dr = aPorcImss(0)

                        ''''''''''''''PORCENTAJES DE APORTACION
                        dCapEnf = IIf(IsDBNull(dr("cpt")) = False, dr("cpt"), 0)
                        ' Each percentage column of the selected row feeds one component. A DBNull
                        ' column is treated as 0.
                        dExcedentePat = IIf(IsDBNull(dr("pdt")) = False, dr("pdt"), 0)

                        dRCVp_CF = IIf(IsDBNull(dr("crpt")) = False, dr("crpt"), 0)
                        dExcedenteObr = IIf(IsDBNull(dr("ivt")) = False, dr("ivt"), 0)

                        dRCVp_CI = IIf(IsDBNull(dr("cvt")) = False, dr("cvt"), 0)
                        ' dblGuarderia and dblESTANCIAS are Int32, so the cvst and ivst values are
                        ' stored as whole numbers. They serve as multiples of UMA for the wage
                        ' caps further down.
                        dblGuarderia = IIf(IsDBNull(dr("cvst")) = False, dr("cvst"), 0)
                        dblESTANCIAS = IIf(IsDBNull(dr("ivst")) = False, dr("ivst"), 0)

                    End If

                    ' Only the part of the wage above three UMA is charged. For example, SBC 500,
                    ' UMA 100 and a rate of 1.1 give (500 − 300) × 0.011 = 2.2 per day, times 13
                    ' days = 28.6. A wage below three UMA gives a negative amount, which the next
                    ' check turns into 0.
                    dblCapEnf = ((dblSBCCAB - (dblUMA * 3)) * (dCapEnf / 100)) * intNominaFaltas

                    If dblCapEnf < 0 Then
                        dblCapEnf = 0
                    End If

                    ' These two components are a flat percentage of the full integrated wage,
                    ' times their day counts, with no cap.
                    dblCapInv = (dblSBCCAB * (dExcedentePat / 100)) * intNominaDiasPagoNoCot
                    dblAsegur = (dblSBCCAB * (dRCVp_CF / 100)) * intFaltas


                    ' The wage used is capped at dblESTANCIAS times UMA. For example, with 25 and
                    ' UMA 100, an SBC of 3000 is charged on 2500, while an SBC of 2000 is charged
                    ' as is.
                    If oTrabajador.SueldoIntegrado >= dblESTANCIAS * dblUMA Then
                        dblINFONAVIT = (dblUMA * dblESTANCIAS * (dExcedenteObr / 100)) * intDiasIV
                    Else
                        dblINFONAVIT = (oTrabajador.SueldoIntegrado * (dExcedenteObr / 100)) * intDiasIV
                    End If

                    ' The same kind of cap, using dblGuarderia as the UMA multiple and the cvt
                    ' rate.
                    If oTrabajador.SueldoIntegrado >= dblGuarderia * dblUMA Then
                        dblRCV = (dblUMA * dblGuarderia * (dRCVp_CI / 100)) * intDiasCV
                    Else
                        dblRCV = (oTrabajador.SueldoIntegrado * (dRCVp_CI / 100)) * intDiasCV
                    End If

                    If dblCapEnf < 0 Then
                        dblCapEnf = 0
                    End If


                    ' Concept 52 is the sum of all five components. 52A holds only the two capped
                    ' components, so it is always a part of 52.
                    cCONCEPTOS("52").Total = dblCapEnf + dblCapInv + dblAsegur + dblINFONAVIT + dblRCV
                    cCONCEPTOS("52A").Total = dblINFONAVIT + dblRCV


                End If
            End With

        Catch oEx As Exception
            ' An exception stops the calculation wherever it happens, so the Totals assigned
            ' before the failure stay as they are.
            MessageBox.Show("d_52_IMSS_ : " & oEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total takes Cap1; otherwise Total is not changed. Exento and Gravado are set
    ''' to 0 in both cases.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With cCONCEPTOS("53A")
                If .Capturado Then .Total = .Cap1
                .Exento = 0
                .Gravado = 0
            End With
        Catch oEx As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & oEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other functions here, mSALDOS comes before mANUALES, so positional callers must
    ''' follow this order.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            With cCONCEPTOS("54")
                If .Capturado Then
                    .Total = .Cap1
                    cCONCEPTOS("54A").Total = .Cap1
                Else
                    ' Without a capture, 54 and 54A both mirror concept 42, so concept 42 must be
                    ' computed before this runs.
                    .Total = cCONCEPTOS("42").Total
                    cCONCEPTOS("54A").Total = cCONCEPTOS("42").Total
                End If
            End With
        Catch oEx As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & oEx.Message)
        End Try
    End Function
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            If cCONCEPTOS("55").Capturado Then
                cCONCEPTOS("55").Total = cCONCEPTOS("55").Cap1
            Else
                Dim dblSDO As Double

                ' The salary argument is the sum of 51, 51B and 51C. 51A and 52 are passed
                ' separately.
                dblSDO = cCONCEPTOS("51").Total + cCONCEPTOS("51B").Total + cCONCEPTOS("51C").Total

                oTrabajador.LoadKardexBasico()

                ' Passes the company, worker, payroll type and period keys, the PERC total and the
                ' deduction totals computed earlier, with the last five arguments at 0. Concept 52
                ' must be final before this point.
                cCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(oTrabajador.ClaveCompania, oTrabajador.Clave, oPeriodo.TipoNomina, oPeriodo.Clave, cCONCEPTOS("PERC").Total, dblSDO, cCONCEPTOS("51A").Total, cCONCEPTOS("52").Total, 0, 0, 0, 0, 0)
            End If
        Catch oEx As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & oEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 56 from the worker's credit type. Types 1 and 4 use a percentage of the
    ''' wage, type 2 a fixed monthly amount, and type 3 a multiple of the daily minimum or UMA. The
    ''' result is prorated by the days counted for the period.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim cANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            ' Days in the month of the period's start. It is used to prorate type 2 credits.
            Dim intDiasDelMes As Double = DateTime.DaysInMonth(oPeriodo.FechaInicial.Year, oPeriodo.FechaInicial.Month)
            Dim intDiasCotizados As Double
            Dim intFaltas As Integer = 0
            Dim dblPorcCredito As Double = 0
            Dim rows() As Data.DataRow
            Dim rowsDescuentos() As Data.DataRow
            Dim dblSalMinLimite As Double
            Dim strWhere As String
            Dim dblSalarioLimite As Double
            Dim dblDescuentoMensual As Double

            Dim intAjuste As Integer = 0
            If intDiasDelMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And oTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                intAjuste = 1
            End If

            With mCONCEPTOS("56")
                If .Capturado Then

                    .Total = .Cap1

                Else
                    ' When Tipo_mov_infonavit is 1, the result is 0. When TipoCredito is outside
                    ' 1–4, Total is left unchanged.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' For a proportional credit, the day count starts at
                            ' DiasCalculoInfonavit and loses one day for each absence row (types
                            ' F, O, P, R, S) and each incapacity row (types I, M, T) dated from
                            ' the credit start to the period end. For example, 30 − 2 − 1 = 27.
                            ' The count never goes below 0.
                            If mTRABAJADOR.InfonavitProporcional Then
                                intDiasCotizados = mTRABAJADOR.DiasCalculoInfonavit
                                strWhere = "(cve146='" & oTrabajador.Clave.Trim & "') and (fha194>='" & Format(oTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & "fha194<='" & Format(oPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                rows = MOD_TABLAS.gdtFALTAS.Select(strWhere)
                                intFaltas = rows.Length

                                strWhere = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim & "') and (FECHA>='" & Format(oTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & "FECHA<='" & Format(oPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                rows = MOD_TABLAS.gdtINCAPACIDADES.Select(strWhere)
                                intFaltas = intFaltas + rows.Length
                                intDiasCotizados = intDiasCotizados - intFaltas
                                If intDiasCotizados <= 0 Then intDiasCotizados = 0
                            Else
                                ' Otherwise, the payroll day concepts are summed and the 31-day
                                ' adjustment computed above is added.
                                intDiasCotizados = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                intDiasCotizados = intDiasCotizados + intAjuste
                            End If

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                ' Credits granted up to the cutoff take their percentage from the
                                ' discount table, by the bracket of wage divided by the minimum
                                ' wage. Later credits use ValorCredito directly as the percentage.
                                If oTrabajador.FechaOtorgamiento <= "30/1/1998" Then
                                    'OBTIENE EL SALARIO MINIMO VIGENTE DEL MES DE IMSS

                                    dblSalMinLimite = GetSalarioMinimo_(oTrabajador, oPeriodo)

                                    'OBTIENE EL RESULTADO DE LA DIVISION DEL SBCCab / salario minimo en curso 
                                    dblSalarioLimite = oTrabajador.SueldoIntegrado / dblSalMinLimite


                                    'BUSQUEDA EN LA TABLA DE DESCUENTOS
                                    rowsDescuentos = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & dblSalarioLimite & " AND Rango_superior >= " & dblSalarioLimite)

                                    ' If no bracket row matches, dblPorcCredito stays 0 and the
                                    ' deduction works out to 0.
                                    If rowsDescuentos.Length > 0 Then
                                        ' A ValorCredito of 20, 25 or 30 selects the matching
                                        ' table column. Any other value is used as the percentage
                                        ' itself.
                                        If oTrabajador.ValorCredito = 20 Then
                                            dblPorcCredito = rowsDescuentos(0)("20%")
                                        Else
                                            If oTrabajador.ValorCredito = 25 Then
                                                dblPorcCredito = rowsDescuentos(0)("25%")
                                            Else
                                                If oTrabajador.ValorCredito = 30 Then
                                                    dblPorcCredito = rowsDescuentos(0)("30%")
                                                Else
                                                    dblPorcCredito = mTRABAJADOR.ValorCredito
                                                End If

                                            End If

                                        End If

                                    End If
                                Else
                                    dblPorcCredito = mTRABAJADOR.ValorCredito

                                End If

                                ' For example, 20 percent of an SBC of 400 over 15 days gives 0.2
                                ' × 6000 = 1200.
                                .Total = (dblPorcCredito * (mTRABAJADOR.SueldoIntegrado * intDiasCotizados) / 100)

                                dblDescuentoMensual = (mTRABAJADOR.SueldoIntegrado * intDiasDelMes * (dblPorcCredito / 100))
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' A fixed monthly amount is prorated by calendar days. For
                                ' example, 3100 / 31 × 15 = 1500.
                                .Total = (mTRABAJADOR.ValorCredito / intDiasDelMes * intDiasCotizados)
                                dblDescuentoMensual = mTRABAJADOR.ValorCredito
                                dblDescuentoMensual = (dblDescuentoMensual / 30) * intDiasDelMes

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' The base is UMA when Aplica_Uma is "SI", otherwise the minimum
                                ' wage. Twice the monthly multiple is spread over the bimester
                                ' days. For example, 100 × 10 × 2 / 60 ≈ 33.33 per day, times 15
                                ' days = 500.
                                Dim dblSalMin As Double = IIf(oTrabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                .Total = (((dblSalMin * mTRABAJADOR.ValorCredito * 2) / oPeriodo.Dias_Bim) * intDiasCotizados)
                                dblDescuentoMensual = dblSalMin * mTRABAJADOR.ValorCredito
                                dblDescuentoMensual = (dblDescuentoMensual / 30) * intDiasDelMes
                            End If

                        End If
                    Else
                        mCONCEPTOS("56").Total = 0
                    End If

                End If
            End With
        Catch oEx As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & oEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured value sets 56A; otherwise its Total is not changed.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With cCONCEPTOS("56A")
                If .Capturado Then .Total = .Cap1
            End With
        Catch oEx As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & oEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only workers whose trimmed CategoriaFactor is "S" get a computed amount. When both
    ''' parameters are positive, the percentage result overwrites the fixed amount.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim cANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim dblDiasTrabajados As Double
            If cCONCEPTOS("58").Capturado Then
                cCONCEPTOS("58").Total = cCONCEPTOS("58").Cap1
            Else
                If oTrabajador.CategoriaFactor.Trim = "S" Then
                    If gPARAMS02.CuotaSindicalMonto > 0 Then
                        cCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                        ' The percentage is applied as given, not divided by 100. For example, 15
                        ' DVIG days + 0 SEPD − 1 DAUS = 14, × 300 × 0.01 = 42.
                        dblDiasTrabajados = cCONCEPTOS("DVIG").Total + cCONCEPTOS("SEPD").Total - cCONCEPTOS("DAUS").Total
                        cCONCEPTOS("58").Total = (dblDiasTrabajados * oTrabajador.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje)
                    End If
                End If
            End If
        Catch oEx As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & oEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 59 is reset to 0 first, so it carries a value only when captured. A Cap1 amount
    ''' takes priority; otherwise Cap2 is a count of meals priced at gPARAMS02.Alimentos.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim dblConsumodeComida As Double
            Dim dblNumComidas As Double
            cCONCEPTOS("59").Total = 0
            If cCONCEPTOS("59").Capturado Then
                If cCONCEPTOS("59").Cap1 <> 0 Then
                    cCONCEPTOS("59").Total = cCONCEPTOS("59").Cap1
                ElseIf cCONCEPTOS("59").Cap2 <> 0 Then
                    cCONCEPTOS("59").Total = cCONCEPTOS("59").Cap2 * gPARAMS02.Alimentos

                Else
                    cCONCEPTOS("59").Total = 0
                End If
            End If

        Catch oEx As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & oEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, category "S" gets the union life-insurance parameter. Any other category,
    ''' including blank, gets SeguroVidaConfianza.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            cCONCEPTOS("60A").Total = 0
            If cCONCEPTOS("60A").Capturado Then
                cCONCEPTOS("60A").Total = cCONCEPTOS("60A").Cap1
            Else
                If oTrabajador.CategoriaFactor = "S" Then
                    cCONCEPTOS("60A").Total = gPARAMS02.SeguroVidaSindicato
                Else
                    cCONCEPTOS("60A").Total = gPARAMS02.SeguroVidaConfianza

                End If
            End If
        Catch oEx As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & oEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is read as a number of days paid at SueldoDiario (for example, 2 × 350 = 700). Cap2 is
    ''' read as a direct amount. Without a capture, Total is not changed.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cCONCEPTOS("61").Capturado Then

                If cCONCEPTOS("61").Cap1 <> 0 Then
                    cCONCEPTOS("61").Total = oTrabajador.SueldoDiario * cCONCEPTOS("61").Cap1
                ElseIf cCONCEPTOS("61").Cap2 <> 0 Then
                    cCONCEPTOS("61").Total = cCONCEPTOS("61").Cap2
                Else
                    cCONCEPTOS("61").Total = 0
                End If

            End If

        Catch oEx As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & oEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-only concept: without a capture, the existing Total is left as it is. Concepts 65
    ''' and 68 below follow the same rule.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With cCONCEPTOS("63")
                If .Capturado Then .Total = .Cap1
            End With
        Catch oEx As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & oEx.Message)
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With cCONCEPTOS("65")
                If .Capturado Then .Total = .Cap1
            End With
        Catch oEx As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & oEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 66 applies only while concept 56 is nonzero, so d_56_CreditoInfonavit must run
    ''' first.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            If cCONCEPTOS("56").Total <> 0 Then 'Si existe Credito InfonaVIT:
                With cCONCEPTOS("66")
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        ' Spreads the policy over the bimester's periods and charges the remainder
                        ' at the bimester's end. For example, a policy of 30 over 4 periods gives
                        ' 7.5 each; if 20 has accumulated by the closing period, it charges 10.
                        ' Once the accumulation reaches the policy, the charge is 0.
                        If cANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                            If oPeriodo.IsBimestreFin Then
                                .Total = gPARAMS02.PolizaSeguroInfonavit - cANUALES("66").AcumuladoBimestral
                            Else
                                .Total = gPARAMS02.PolizaSeguroInfonavit / oPeriodo.PeriodosBimestre
                            End If
                        Else
                            .Total = 0

                        End If

                    End If
                End With
            Else
                cCONCEPTOS("66").Total = 0
            End If
        Catch oEx As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & oEx.Message)
        End Try
    End Function
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With cCONCEPTOS("68")
                If .Capturado Then .Total = .Cap1
            End With
        Catch oEx As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & oEx.Message)
        End Try
    End Function
End Class
