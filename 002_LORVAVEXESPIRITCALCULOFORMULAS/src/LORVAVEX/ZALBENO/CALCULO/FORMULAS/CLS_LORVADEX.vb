' Payroll formulas for one worker and one period, each reading and writing concept totals kept
' under text keys in a shared concept collection. Every method first checks whether the concept
' was captured by hand; if so the captured amount wins, otherwise the amount is derived from other
' totals, worker data, global parameters and global rate, absence and discount tables. Several
' methods read totals written earlier by others, so calling order matters: 53 reads 45, 54 and 54A
' read 42, 55 reads 52, and 56B reads the 56 just set. Any exception is shown in a message box and
' the concept keeps whatever total it already had.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
#Region "Imports"
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CONSTANTES
Imports LORVAVEX.ZALBENO.Formulas
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Data
Imports LORVAVEX.ZALBENO.CALCULO.CALCULO


#End Region
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_LORVADEX : Implements I_FORMULARIO

#Region "Volumen 3.3"


#Region "Formula 52 IMSS"

    ''' <summary>
    ''' Derives concept 52 from the worker's integrated daily salary, multiplied over a day count
    ''' and split into five rate-based components. When a salary movement falls inside the period,
    ''' the days before and after it are priced separately and added. The amount goes into the
    ''' collection's "52" total; the function's own return value is Nothing.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mConceptos2 As CLS_COLLECTION_CONCEPTOS
            Dim dblMontoIMSS As Double
            Dim dRet
            Dim intDiasPeriodoPrima, _
                intDiasAusPrima, _
                intIncapPrima As Integer
            Dim blnFlagCotizaPrima As Boolean
            Dim dblDiasPeriodoPrima As Double
            Dim dblDiasAusPrima As Double
            Dim dblIncapPrima As Double
            Dim mPeriodoPrima As CLS_PERIODO
            Dim dblRegImss As Double
            Dim dblMonto As Double
            Dim dblPrima As Double
            Dim dblCtaVivienda As Double
            Dim dblSeguroVivienda As Double
            Dim dblRetiroPDA As Double
            Dim dblPrimaIra As Double
            Dim dblPrimaRet As Double
            Dim dblTasaRet As Double
            Dim dblCuotaFija2 As Double
            Dim aryPorcImss() As DataRow
            Dim drNewPorc As DataRow
            Dim intDiasCotizar As Double
            Dim dblSueldoIntegrado As Double
            Dim dblUmaConst As Double
            Dim dblSmgvConst As Double
            Dim dblPDA5Uma, dblPDA9Uma, dblPCV5Uma, dblPCV9Uma, dblPSV9Uma, _
                   dblPDAR, dblPCVR, dblPSVR, dblCMS, dblCMSR, dblSMGDF As Double
            Dim intGIRO, intGIROR As Integer
            Dim MontoCtav As Double
            Dim MontoSeguroV As Double
            Dim MontoIdaa As Double
            Dim MontoRetiroPda As Double
            Dim MontoCms As Double
            Dim UMA As Double
            Dim mFactorIntegracion As Double
            Dim dblDiasVigentes As Double
            With mCONCEPTOS

                ' Both variables hold the daily UMA parameter; UMA is the one the formulas below
                ' multiply by.
                UMA = gPARAMS02.UMA_Diario
                dblUmaConst = gPARAMS02.UMA_Diario
                Dim dblCia
                Dim dblTra

                Dim dblMontoIVCF As Double
                Dim dblMontoIVSF As Double
                Dim dblMontoICF As Double
                Dim dblMontoISF As Double
                Dim dblMontoICTF As Double
                Dim dblMontoISTF As Double
                Dim dblMontoIRTF As Double
                Dim dblMontoISVF As Double
                Dim dblMontoICVF As Double

                ' Day base for the rest of the method. With concept 50 captured it is worked days
                ' minus DVAC and DPXP (15 worked, 2 DVAC, 1 DPXP gives 12); otherwise the DVIG
                ' total is used as is.
                If .Item("50").Capturado Then
                    dblDiasVigentes = mTRABAJADOR.DiasTrabajados - _
                                       (.Item("DVAC").Total + _
                                        .Item("DPXP").Total)
                Else
                    dblDiasVigentes = .Item("DVIG").Total
                End If

                ' Captured amounts are taken from the first nonzero of Cap1, Cap2 and Cap3, in
                ' that order; if all three are zero the total is 0.
                If .Item("52").Capturado Then

                    If .Item("52").Cap1 <> 0 Then
                        .Item("52").Total = .Item("52").Cap1
                    ElseIf Not .Item("52").Cap2 = 0 Then
                        .Item("52").Total = .Item("52").Cap2
                    ElseIf Not .Item("52").Cap3 = 0 Then
                        .Item("52").Total = .Item("52").Cap3
                    Else
                        .Item("52").Total = 0

                    End If
                Else

                    ' Salaries below 1.0452 times the minimum wage get no charge and leave the
                    ' method at once, so 52A is not reset on this path. Example: minimum wage 200
                    ' gives a threshold of 209.04, so a salary of 209 yields 0.
                    If mTRABAJADOR.SueldoIntegrado < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                        .Item("52").Total = 0
                        Exit Function
                    End If

                    ' A movement inside the period splits the charge into two parts: days before
                    ' the movement at the previous integrated salary and days after it at the
                    ' current one.
                    If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                        Dim dblDiasNoMov As Double
                        Dim dblDiasMov As Double
                        Dim dblCP As Double
                        Dim dblMontoISNP As Double
                        Dim dblExtSindical As Double
                        Dim dblIVT As Double
                        Dim dblSalarioBase As Double
                        Dim mDt() As DataRow
                        Dim mDr As DataRow
                        Dim dblCPT As Double
                        Dim dblPDT As Double
                        Dim dblCRPT As Double
                        Dim intCVST As Integer
                        Dim intIVST As Integer
                        Dim dblCVT As Double
                        Dim dblMontoIRT As Double
                        Dim dblPVT As Double
                        Dim dblMontoIVST As Double
                        Dim dblMontoISVT As Double
                        Dim dblMontoICVT As Double
                        ' Days before the movement are the day base minus the worker's movement
                        ' days. With 15 base days and 5 movement days, 10 days are priced at the
                        ' old salary and 5 at the new one.
                        dblDiasNoMov = dblDiasVigentes - mTRABAJADOR.DiasMovimiento
                        dblDiasMov = mTRABAJADOR.DiasMovimiento

                        dblMontoIVCF = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365

                        dblMontoIVSF = (.Item("10").Total + _
                        .Item("19").Total + _
                        .Item("18").Total + _
                        .Item("17").Total + _
                        .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                        ' The first half is priced at the integrated salary that was in force
                        ' before the movement.
                        dblSalarioBase = mTRABAJADOR.SalarioIntegradoAnterior

                        ' Selects rate rows dated on or before now, newest first, and uses only
                        ' the first. If no row matches, every rate stays at 0 and every component
                        ' below comes out as 0.
                        mDt = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                        If mDt.Length > 0 Then
                            mDr = mDt(0)
                            ' Null columns become 0. IIf evaluates both branches, and the non-null
                            ' value is converted to the variable's type, so cvst and ivst become
                            ' whole numbers.
                            dblCPT = IIf(IsDBNull(mDr("cpt")), 0, mDr("cpt"))
                            dblPDT = IIf(IsDBNull(mDr("pdt")), 0, mDr("pdt"))
                            dblCRPT = IIf(IsDBNull(mDr("crpt")), 0, mDr("crpt"))
                            dblIVT = IIf(IsDBNull(mDr("ivt")), 0, mDr("ivt"))
                            dblCVT = IIf(IsDBNull(mDr("cvt")), 0, mDr("cvt"))
                            intCVST = IIf(IsDBNull(mDr("cvst")), 0, mDr("cvst"))
                            intIVST = IIf(IsDBNull(mDr("ivst")), 0, mDr("ivst"))
                        End If

                        ' The Integer day variables round fractional day counts to the nearest
                        ' whole number, with ties going to the even number, before they are used
                        ' as multipliers.
                        intDiasPeriodoPrima = dblDiasNoMov
                        intDiasAusPrima = .Item("DAUS").Total
                        intIncapPrima = .Item("DINCAP").Total
                        ' This component applies only to the part of the salary above three UMA,
                        ' and absence days count toward its days. Example: UMA 100, salary 500,
                        ' rate 1.1 gives (500 - 300) × 0.011 = 2.2 per day, or 22 over 10 days. A
                        ' salary under three UMA gives a negative product, which the next line
                        ' turns into 0.
                        dblMontoICF = (dblSalarioBase - (UMA * 3)) * (dblCPT / 100) * (intDiasPeriodoPrima + intDiasAusPrima)
                        If dblMontoICF < 0 Then dblMontoICF = 0
                        dblMontoIRTF = (dblSalarioBase * (dblPDT / 100)) * (intDiasPeriodoPrima + intDiasAusPrima)
                        dblMontoISF = (dblSalarioBase * (dblCRPT / 100)) * (intDiasPeriodoPrima + intDiasAusPrima)
                        ' These two components use the salary capped at ivst (or cvst) times UMA
                        ' and count only the period days, not absence days. Example: ivst 25 and
                        ' UMA 100 give a cap of 2500, so a salary of 3000 is charged as 2500 and a
                        ' salary of 2000 as 2000.
                        If mTRABAJADOR.SalarioIntegradoAnterior >= (intIVST * UMA) Then
                            dblMontoISVF = (UMA * intIVST * (dblIVT / 100)) * intDiasPeriodoPrima
                        Else
                            dblMontoISVF = (mTRABAJADOR.SalarioIntegradoAnterior * (dblIVT / 100)) * intDiasPeriodoPrima
                        End If
                        If mTRABAJADOR.SalarioIntegradoAnterior >= (intCVST * UMA) Then
                            dblMontoICVF = (UMA * intCVST * (dblCVT / 100)) * intDiasPeriodoPrima
                        Else
                            dblMontoICVF = (mTRABAJADOR.SalarioIntegradoAnterior * (dblCVT / 100)) * intDiasPeriodoPrima
                        End If
                        If dblMontoICF < 0 Then dblMontoICF = 0
                        ' Total of the pre-movement half, before the same rate lookup is repeated
                        ' for the post-movement half.
                        MontoIdaa = dblMontoICF + dblMontoIRTF + dblMontoISF + dblMontoISVF + dblMontoICVF

                        dblMontoIVCF = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365

                        dblMontoIVSF = (.Item("10").Total + _
                        .Item("19").Total + _
                        .Item("18").Total + _
                        .Item("17").Total + _
                        .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                        ' From here on the current integrated salary is the base, for the days
                        ' from the movement onward.
                        dblSalarioBase = mTRABAJADOR.SueldoIntegrado

                        mDt = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                        If mDt.Length > 0 Then
                            mDr = mDt(0)
                            dblCPT = IIf(IsDBNull(mDr("cpt")), 0, mDr("cpt"))
                            dblPDT = IIf(IsDBNull(mDr("pdt")), 0, mDr("pdt"))
                            dblCRPT = IIf(IsDBNull(mDr("crpt")), 0, mDr("crpt"))
                            dblIVT = IIf(IsDBNull(mDr("ivt")), 0, mDr("ivt"))
                            dblCVT = IIf(IsDBNull(mDr("cvt")), 0, mDr("cvt"))
                            intCVST = IIf(IsDBNull(mDr("cvst")), 0, mDr("cvst"))
                            intIVST = IIf(IsDBNull(mDr("ivst")), 0, mDr("ivst"))
                        End If

                        ' Second half: days from the movement on, priced at the current integrated
                        ' salary set above. Absence days are already counted in the first half.
                        intDiasPeriodoPrima = dblDiasMov
                        intDiasAusPrima = 0
                        ' The incapacity count is assigned here but none of the formulas that
                        ' follow use it.
                        intIncapPrima = .Item("DINCAP").Total
                        dblMontoICF = (dblSalarioBase - (UMA * 3)) * (dblCPT / 100) * (intDiasPeriodoPrima + intDiasAusPrima)
                        If dblMontoICF < 0 Then dblMontoICF = 0
                        dblMontoIRTF = (dblSalarioBase * (dblPDT / 100)) * (intDiasPeriodoPrima + intDiasAusPrima)
                        dblMontoISF = (dblSalarioBase * (dblCRPT / 100)) * (intDiasPeriodoPrima + intDiasAusPrima)
                        If mTRABAJADOR.SueldoIntegrado >= (intIVST * UMA) Then
                            dblMontoISVF = (UMA * intIVST * (dblIVT / 100)) * intDiasPeriodoPrima
                        Else
                            dblMontoISVF = (mTRABAJADOR.SueldoIntegrado * (dblIVT / 100)) * intDiasPeriodoPrima
                        End If
                        If mTRABAJADOR.SueldoIntegrado >= (intCVST * UMA) Then
                            dblMontoICVF = (UMA * intCVST * (dblCVT / 100)) * intDiasPeriodoPrima
                        Else
                            dblMontoICVF = (mTRABAJADOR.SueldoIntegrado * (dblCVT / 100)) * intDiasPeriodoPrima
                        End If
                        If dblMontoICF < 0 Then dblMontoICF = 0
                        ' Total of the post-movement half. Its absence term is 0, so absence days
                        ' are charged only once, at the old salary.
                        MontoCms = dblMontoICF + dblMontoIRTF + dblMontoISF + dblMontoISVF + dblMontoICVF
                        .Item("52A").Total = 0
                        ' 52A is cleared, so the whole charge sits in 52 as the sum of both
                        ' halves.
                        .Item("52").Total = MontoIdaa + MontoCms

                    Else
                        dblMontoIVCF = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365
                        dblMontoIVSF = (.Item("10").Total + _
                        .Item("19").Total + _
                        .Item("18").Total + _
                        .Item("17").Total + _
                        .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                        Dim dblSalarioBase As Double
                        ' Without a movement, a single pass at the current integrated salary
                        ' covers the whole period.
                        dblSalarioBase = mTRABAJADOR.SueldoIntegrado

                        Dim dblCP As Double
                        Dim dblMontoISNP As Double
                        Dim dblExtSindical As Double
                        Dim dblIVT As Double
                        Dim mDt() As DataRow
                        Dim mDr As DataRow
                        Dim dblCPT As Double
                        Dim dblPDT As Double
                        Dim dblCRPT As Double
                        Dim intCVST As Integer
                        Dim intIVST As Integer
                        Dim dblCVT As Double
                        Dim dblMontoIRT As Double
                        Dim dblPVT As Double
                        Dim dblMontoIVST As Double
                        Dim dblMontoISVT As Double
                        Dim dblMontoICVT As Double

                        mDt = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                        If mDt.Length > 0 Then
                            mDr = mDt(0)
                            dblCPT = IIf(IsDBNull(mDr("cpt")), 0, mDr("cpt"))
                            dblPDT = IIf(IsDBNull(mDr("pdt")), 0, mDr("pdt"))
                            dblCRPT = IIf(IsDBNull(mDr("crpt")), 0, mDr("crpt"))
                            dblIVT = IIf(IsDBNull(mDr("ivt")), 0, mDr("ivt"))
                            dblCVT = IIf(IsDBNull(mDr("cvt")), 0, mDr("cvt"))
                            intCVST = IIf(IsDBNull(mDr("cvst")), 0, mDr("cvst"))
                            intIVST = IIf(IsDBNull(mDr("ivst")), 0, mDr("ivst"))
                        End If

                        ' The day count adds the DPEND and DVAC totals to the day base. Absence
                        ' days (DAUS) are added on top only for the first three components.
                        ' Example: 12 base days, 1 DPEND and 2 DVAC give 15 days, or 17 with 2
                        ' DAUS days.
                        intDiasPeriodoPrima = dblDiasVigentes + .Item("DPEND").Total + .Item("DVAC").Total
                        intDiasAusPrima = .Item("DAUS").Total
                        intIncapPrima = .Item("DINCAP").Total
                        ' The same five formulas as in the movement branch, so the worked examples
                        ' given there hold here as well.
                        dblMontoICF = (dblSalarioBase - (UMA * 3)) * (dblCPT / 100) * (intDiasPeriodoPrima + intDiasAusPrima)
                        If dblMontoICF < 0 Then dblMontoICF = 0
                        dblMontoIRTF = (dblSalarioBase * (dblPDT / 100)) * (intDiasPeriodoPrima + intDiasAusPrima)
                        dblMontoISF = (dblSalarioBase * (dblCRPT / 100)) * (intDiasPeriodoPrima + intDiasAusPrima)
                        If mTRABAJADOR.SueldoIntegrado >= (intIVST * UMA) Then
                            dblMontoISVF = (UMA * intIVST * (dblIVT / 100)) * intDiasPeriodoPrima
                        Else
                            dblMontoISVF = (mTRABAJADOR.SueldoIntegrado * (dblIVT / 100)) * intDiasPeriodoPrima
                        End If
                        If mTRABAJADOR.SueldoIntegrado >= (intCVST * UMA) Then
                            dblMontoICVF = (UMA * intCVST * (dblCVT / 100)) * intDiasPeriodoPrima
                        Else
                            dblMontoICVF = (mTRABAJADOR.SueldoIntegrado * (dblCVT / 100)) * intDiasPeriodoPrima
                        End If
                        If dblMontoICF < 0 Then dblMontoICF = 0
                        ' The five components are summed into 52 and 52A is cleared, matching the
                        ' movement branch.
                        .Item("52").Total = dblMontoICF + dblMontoIRTF + dblMontoISF + dblMontoISVF + dblMontoICVF
                        .Item("52A").Total = 0

                    End If
                End If
            End With
        Catch ex As Exception
            ' An error shows the method name and message, and 52 keeps whatever total it had when
            ' the error occurred.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formula 53 VALES DESPENSA"

    ''' <summary>
    ''' Keeps concept 53 and concept 45 consistent. Concept 45 must already be computed when this
    ''' runs without a capture.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                ' Only a nonzero Cap1 is used, and it overwrites 45 as well. A capture with Cap1 =
                ' 0 leaves both totals untouched.
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    ' Without a capture, 53 simply mirrors the current 45 total.
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formula 54 FONDO DE AHORRO"

    ''' <summary>
    ''' Sets concept 54 for the period and carries its running balance forward from the saldo
    ''' collection.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured amounts take the first nonzero of Cap1, Cap2 and Cap3. On this path the
                ' balance (Saldo) is not updated.
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                    ElseIf Not .Item("54").Cap2 = 0 Then
                        .Item("54").Total = .Item("54").Cap2
                    ElseIf Not .Item("54").Cap3 = 0 Then
                        .Item("54").Total = .Item("54").Cap3
                    Else
                        .Item("54").Total = 0
                    End If
                Else
                    ' The computed amount equals concept 42, which must already hold its total for
                    ' this period.
                    .Item("54").Total = .Item("42").Total
                    ' New balance = prior saldo + this period's amount. Example: prior 1200 and
                    ' 300 now give 1500. With no prior entry, the balance starts at this period's
                    ' amount.
                    If mSALDOS("54") IsNot Nothing Then
                        .Item("54").Saldo = mSALDOS("54").Saldo + .Item("54").Total
                    Else
                        .Item("54").Saldo = .Item("54").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formula 54A FONDO DE AHORRO"

    ''' <summary>
    ''' Works exactly like the 54 formula, also fed from concept 42, but reads and writes the 54A
    ''' entries and its own 54A saldo.
    ''' </summary>
    Public Function d_54A_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("54A").Capturado Then
                    If .Item("54A").Cap1 <> 0 Then
                        .Item("54A").Total = .Item("54A").Cap1
                    ElseIf Not .Item("54A").Cap2 = 0 Then
                        .Item("54A").Total = .Item("54A").Cap2
                    ElseIf Not .Item("54A").Cap3 = 0 Then
                        .Item("54A").Total = .Item("54A").Cap3
                    Else
                        .Item("54A").Total = 0
                    End If
                Else
                    .Item("54A").Total = .Item("42").Total
                    If mSALDOS("54A") IsNot Nothing Then
                        .Item("54A").Saldo = mSALDOS("54A").Saldo + .Item("54A").Total
                    Else
                        .Item("54A").Saldo = .Item("54A").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54A_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formula 54B DEVOLUCION DE FONDO DE AHORRO"

    ''' <summary>
    ''' Only a hand capture sets 54B, using Cap1 or 0. Without a capture the total is left as it
    ''' was. The method is Overridable, so a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                               ByVal mPERIODO As CLS_PERIODO, _
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("54B").Capturado Then
                    If .Item("54B").Cap1 <> 0 Then
                        .Item("54B").Total = .Item("54B").Cap1
                    Else
                        .Item("54B").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formula 54C FONDO DE AHORRO DEL MES DE DICIEMBRE"

    ''' <summary>
    ''' Only a hand capture sets 54C, using Cap1 or 0. Without a capture the total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("54C").Capturado Then
                    If .Item("54C").Cap1 <> 0 Then
                        .Item("54C").Total = .Item("54C").Cap1
                    Else
                        .Item("54C").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formula 55 PENSION_ALIMENTICIA"

    ''' <summary>
    ''' Fills concept 55 either from a capture or from the shared pension calculation.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '--------------------------------------------------------------------------------------------------
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConceptos2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            '--------------------------------------------------------------------------------------------------
            With mConceptos2
                ' A capture uses Cap1 only, with no fallback to Cap2 or Cap3, so a capture with
                ' Cap1 = 0 yields 0.
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' The worker's kardex is loaded first, and the calculation then receives the
                    ' company, worker, payroll type, period key and the PERC, 51, 51A and 52
                    ' totals. Those four concepts must already be computed, and the five trailing
                    ' arguments are passed as 0.
                    mTRA.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia( _
                        mTRA.ClaveCompania, _
                        mTRA.Clave, _
                        mPER.TipoNomina, _
                        mPER.Clave, _
                        .Item("PERC").Total, _
                        .Item("51").Total, _
                        .Item("51A").Total, _
                        .Item("52").Total, _
                        0, 0, 0, 0, 0)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formula 56 CREDITO INFONAVIT"


    ''' <summary>
    ''' Sets concept 56 according to the worker's credit type, then 56B as a per-period share of a
    ''' fixed annual policy amount, capped by what has already been accumulated in the bimester.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim dblDescuento As Double
            Dim mConceptos2 As CLS_COLLECTION_CONCEPTOS
            Dim intDiasPeriodo As Integer
            Dim intDiasCotizados As Double
            Dim dTotalVale As Double = 0
            Dim intFaltas As Integer = 0
            Dim intIncapacidad As Integer = 0
            Dim blnMovito As Boolean = False
            Dim mPER As CLS_PERIODO
            Dim mTRA As CLS_TRABAJADORc
            With mTRABAJADOR
                mTRA = mTRABAJADOR
                mConceptos2 = mCONCEPTOS
                mPER = mPERIODO

                '--------------------------------------------------------------------------------------------------

                intDiasPeriodo = mPER.Dias
                ' The type 2 formula divides by this value, so a monthly amount is split in two:
                ' 30 / 15 = 2 payments.
                intDiasPeriodo = 15
                Dim dblMontoInfonavit As Double

                ' Quoted days = worked days minus DVAC and DPXP. The formulas below add DVAC and
                ' DPXP back, so in effect they count worked days + DPEND − absences.
                intDiasCotizados = mTRA.DiasTrabajados - (mConceptos2("DVAC").Total + mConceptos2("DPXP").Total)

                With mConceptos2
                    If .Item("56").Capturado Then
                        If Not .Item("56").Cap1 = 0 Then
                            .Item("56").Total = .Item("56").Cap1
                        Else
                            .Item("56").Total = 0
                        End If
                    Else

                        Dim dtVale As DataTable
                        Dim drNew6Dias As DataRow()
                        Dim strFiltroFaltas As String
                        Dim intFaltas2 As Integer
                        Dim intIncapacidad2 As Integer
                        Dim i As Integer
                        Dim pintDiasPeriodoBim As Integer
                        Dim pdblVale As Double
                        Dim drFaltas() As DataRow
                        Dim gDtIncap() As DataRow
                        Dim blnFaltas As Boolean = False
                        Dim blnIncapacidades As Boolean = False

                        ' Counts the worker's absence records of types F, S, P and X between the
                        ' cut-off dates; each matching row counts as one day.
                        strFiltroFaltas = "(cve146='" + mTRA.Clave + "') and " & _
                        "(fha194>='" + Format(mPER.FechaCorteInicial, "dd/MM/yyyy") + "' and " & _
                        "fha194<='" + Format(mPER.FechaCorteFinal, "dd/MM/yyyy") + "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"

                        drFaltas = gdtFALTAS.Select(strFiltroFaltas)
                        intFaltas = drFaltas.Length


                        ' Counts incapacity records within the same cut-off dates. This count is
                        ' used only to choose the type 2 formula.
                        strFiltroFaltas = "(CLAVE_TRABAJADOR = '" + mTRA.Clave + "') and " & _
                        "(fecha>='" + Format(mPER.FechaCorteInicial, "dd/MM/yyyy") + "' and " & _
                        "fecha<='" + Format(mPER.FechaCorteFinal, "dd/MM/yyyy") + "')"
                        gDtIncap = gdtINCAPACIDADES.Select(strFiltroFaltas)
                        intIncapacidad = gDtIncap.Length


                        ' True when the last movement is A or R and its date falls inside the
                        ' period. Such a movement forces the per-day type 2 formula.
                        blnMovito = _
                            IIf((mTRA.UltimoMovimiento = "A" Or mTRA.UltimoMovimiento = "R") _
                            And (mTRA.FechaUltimoMov >= mPER.FechaInicial And mTRA.FechaUltimoMov <= mPER.FechaFinal), True, False)

                        ' Types 1 and 4 are percentage credits applied to integrated salary times
                        ' days.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' For older grant dates, the percentage comes from a discount table
                            ' row selected by salary measured in minimum wages.
                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then

                                Dim dblSMG As Double
                                dblSMG = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                Dim dblSalCot As Double
                                dblSalCot = mTRABAJADOR.SueldoIntegrado / dblSMG

                                Dim drNewDto() As DataRow
                                ' The lower bound is exclusive and the upper bound inclusive.
                                ' Example: salary 400 with minimum wage 200 gives 2.0 wages, which
                                ' matches a row covering 1.0 to 2.0.
                                drNewDto = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & dblSalCot & _
                                                                        " AND Rango_superior >= " & dblSalCot & "")


                                ' ValorCredito 20, 25 or 30 selects the matching column, and any
                                ' other value is used directly as the percentage. If no row
                                ' matches, the discount stays 0 and so does the total.
                                If drNewDto.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        dblDescuento = drNewDto(0).Item("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        dblDescuento = drNewDto(0).Item("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        dblDescuento = drNewDto(0).Item("30%")
                                    Else
                                        dblDescuento = mTRABAJADOR.ValorCredito
                                    End If
                                End If

                                ' Example: 25% of salary 400 over 15 worked days with 1 absence
                                ' gives 0.25 × 400 × 14 = 1400.
                                .Item("56").Total = dblDescuento * (mTRABAJADOR.SueldoIntegrado * _
                                                                (intDiasCotizados + .Item("DPEND").Total + _
                                                                 .Item("DVAC").Total + _
                                                                     .Item("DPXP").Total - _
                                                                     intFaltas)) / 100
                            Else
                                ' Newer grant dates use ValorCredito directly as the percentage;
                                ' the day count is the same as above.
                                .Item("56").Total = mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * _
                                                                (intDiasCotizados + .Item("DPEND").Total + _
                                                                 .Item("DVAC").Total + _
                                                                     .Item("DPXP").Total - _
                                                                     intFaltas)) / 100
                            End If
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 is a fixed monthly amount. It is paid as a flat half only
                            ' when there are no absences, no incapacity records and no in-period
                            ' movement.
                            If intFaltas = 0 And intIncapacidad = 0 And Not blnMovito Then
                                ' Example: a monthly amount of 3000 gives 3000 / (30 / 15) = 1500.
                                .Item("56").Total = mTRABAJADOR.ValorCredito / (30 / intDiasPeriodo)
                            Else
                                ' Otherwise the monthly amount is prorated per day. Example: 3000
                                ' / 30 × 14 days = 1400.
                                .Item("56").Total = mTRABAJADOR.ValorCredito / 30 * (intDiasCotizados + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total - intFaltas)
                            End If
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            ' Type 3 is expressed in daily units: UMA when the worker's flag is
                            ' "SI", otherwise the minimum wage.
                            pdblVale = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            pintDiasPeriodoBim = DiasBimestre_(mPER.FechaInicial)
                            ' The units are doubled to cover the bimester, spread over its days
                            ' and charged per day. Example: unit 100, ValorCredito 10, a 61-day
                            ' bimester and 15 days give 100 × 10 × 2 / 61 × 15 ≈ 491.80.
                            .Item("56").Total = pdblVale * mTRABAJADOR.ValorCredito * 2 / pintDiasPeriodoBim * (intDiasCotizados + .Item("DPEND").Total + _
                                        .Item("DVAC").Total + _
                                        .Item("DPXP").Total - _
                                        intFaltas)
                        End If

                    End If

                    ' A captured 56B uses Cap1. Otherwise 56B is computed only when 56 is nonzero;
                    ' if not, 56B keeps its previous total.
                    If .Item("56B").Capturado Then
                        .Item("56B").Total = .Item("56B").Cap1

                    ElseIf Not .Item("56").Total = 0 Then
                        ' Per-period share of the policy. Example: a policy of 30 over 4 periods
                        ' in the bimester gives 7.5 per period.
                        Dim dblPolizaIniFin As Double = gPARAMS02.PolizaSeguroInfonavit / mPER.PeriodosBimestre
                        ' The last period of the bimester takes whatever remains of the policy.
                        ' Example: 30 − 22.5 already accumulated = 7.5.
                        If mPER.IsBimestreFin Then
                            .Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("56B").AcumuladoBimestral

                        ElseIf mPER.IsBimestreInicio Then
                            .Item("56B").Total = dblPolizaIniFin
                        ElseIf mANUALES("56B").AcumuladoBimestral + dblPolizaIniFin <= gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("56B").Total = dblPolizaIniFin
                        Else
                            ' Otherwise only the remainder is paid, so the bimester total never
                            ' goes above the policy amount.
                            .Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("56B").AcumuladoBimestral
                        End If
                    End If
                    '----------------------------------------------------------------------------------------------
                End With
            End With
        Catch ex As Exception
            ' An error shows the method name and message; 56 and 56B keep whatever values they had
            ' when the error occurred.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

#End Region


#End Region


End Class
End Namespace
