' Computes payroll concept amounts for one worker and one period: meal-voucher concepts, an
' incapacity subsidy, captured adjustments, and several ISR withholding variants. Every method
' reads and writes entries of the shared concept collection by code, mainly their Total, Exento
' and Gravado values and the captured values Cap1 to Cap3, and takes month-to-date figures from
' the annual collection through AcumuladoMensual. p_45 adds to PSGR, and p_50 and p_56B add to
' PGR1. d_51_ISPT_ and d_51_ISPT_Proyecta read those aggregates, so the perceptions must run first
' on the same collection. Where a concept is flagged Capturado, its captured values generally
' replace the calculated result. Each method catches its own exceptions and shows them in a
' message box, so any writes made before the failure stay in the collection.
Imports LORVAVEX
Imports LORVAVEX.ESPIRIT
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_CALDENOR2_029
    Implements I_FORMULARIO
#Region "Métodos del Cliente"

#Region "Percepciones"
#Region "Vales"
    ''' <summary>
    ''' Calculates concept 45 and splits it into an exempt part and a taxable part. The exempt part
    ''' is also written to 49 and EX49, and the taxable remainder is added to PSGR.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                ' The two caps are chosen separately. AplicaUma is compared with the text "SI" and
                ' sets the daily unit for the taxable cap. Exento_UMA is tested as a boolean and
                ' sets the unit for the exempt cap. Each picks either the UMA or the minimum wage
                ' from gPARAMS02.
                Dim UMA As Double = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim UMAex As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ValeDiarioEx As Double = (UMAex * 30)
                ' The taxable ceiling is the daily unit times the period's days plus the DPEND
                ' total. For example, a unit of 100 with 15 days and 0 DPEND gives 1500.
                Dim ValeDiarioGrav As Double = (UMA * (.Dias + mCONCEPTOS("DPEND").Total))
                Dim ValExento As Double
                Dim Valor As Double
                ' The exempt room is 30 units minus the EX49 exempt amount already accumulated
                ' this month, floored at zero. For example, 30 × 100 = 3000, and with 2000
                ' accumulated only 1000 remains. With 3500 accumulated, the room is 0.
                ValeDiarioEx = (ValeDiarioEx - mANUALES("EX49").AcumuladoMensual)
                ValeDiarioEx = IIf(ValeDiarioEx <= 0, 0, ValeDiarioEx)

                ' A captured amount is used exactly as entered. It is not limited by
                ' ValeDiarioGrav. It is only split against the remaining exempt room.
                If mCONCEPTOS("45").Capturado Then
                    Valor = mCONCEPTOS("45").Cap1

                    If Valor > ValeDiarioEx Then
                        ValExento = ValeDiarioEx
                    Else
                        ValExento = Valor
                    End If
                Else
                    ' Days worked start from DVIG, DVAC, SEPD and DPEND. The next line subtracts
                    ' DAUS and adds DIASO back. For example, 15 + 0 + 0 + 0 - (2 - 1) = 14.
                    Dim DiasTrab As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                    DiasTrab -= (mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total)
                    Dim ValxDis As Double
                    Dim DiasMes As Integer
                    ' División por valor en KardexBasico
                    If Not mTRABAJADOR.Vales_Valor = 0 Then
                        ' Only a Vales_Mes of 0 or 1 sets DiasMes. Any other value leaves it at
                        ' zero before the division below.
                        If mTRABAJADOR.Vales_Mes = 0 Then DiasMes = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        If mTRABAJADOR.Vales_Mes = 1 Then DiasMes = 30

                        ' The worker's monthly voucher value is prorated by days worked. For
                        ' example, 1200 with Vales_Mes = 1 and 14 days gives 1200 / 30 × 14 = 560.
                        Valor = (mTRABAJADOR.Vales_Valor / DiasMes) * DiasTrab
                    Else
                        ' Without a worker-specific value, the monthly amount comes from
                        ' gPARAMS02. Category "S" uses the Sc value over the actual days of the
                        ' starting month. Every other category uses the Cc value over 30 days.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ValxDis = gPARAMS02.ValesDespensaSc
                            DiasMes = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Else
                            ValxDis = gPARAMS02.ValesDespensaCc
                            DiasMes = 30
                        End If
                        Valor = (ValxDis / DiasMes) * DiasTrab
                    End If

                    ' The calculated amount is capped first by the taxable ceiling and then split
                    ' by the exempt room. With Valor 1500 and room 1000, 1000 is exempt and 500
                    ' becomes taxable.
                    If Valor > ValeDiarioGrav Then Valor = ValeDiarioGrav

                    If Valor > ValeDiarioEx Then
                        ValExento = ValeDiarioEx
                    Else
                        ValExento = Valor
                    End If
                End If
                ' When Valor is zero or negative, nothing is written, so 45, 49, EX49 and PSGR
                ' keep their earlier values.
                If Valor > 0 Then

                    mCONCEPTOS("45").Total = Valor
                    mCONCEPTOS("45").Exento = ValExento
                    mCONCEPTOS("49").Total = ValExento
                    mCONCEPTOS("EX49").Total = ValExento
                    ' PSGR is increased rather than assigned. Running this method twice on the
                    ' same collection adds the taxable part twice.
                    mCONCEPTOS("PSGR").Total += (mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A. It starts from zero on each call, so a worker who is neither captured
    ''' nor in the handled company and category ends with a total of 0. The whole amount is treated
    ''' as taxable.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPER As CLS_PERIODO = mPERIODO

                .Item("45A").Total = 0

                ' Loads the worker's basic kardex data before any worker fields are read.
                mTRA.LoadKardexBasico()
                Dim DiasMes As Integer = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

                Dim Diastrab As Double
                ' Days worked include DIASO and exclude DAUS. This matches the count used in p_45.
                Diastrab = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                Diastrab -= .Item("DAUS").Total
                Diastrab += .Item("DIASO").Total

                Dim Av As Double
                Av = mANU("DVIG").AcumuladoMensual + mANU("DVAC").AcumuladoMensual + mANU("SEPD").AcumuladoMensual + mANU("DPEND").AcumuladoMensual
                Av -= mANU("DAUS").AcumuladoMensual
                Av += mANU("DIASO").AcumuladoMensual
                Dim DiasTrabTotal As Double
                DiasTrabTotal = Diastrab + Av

                Dim UMA As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim VlrExe As Double = UMA * Diastrab

                If .Item("45A").Capturado Then
                    ' A captured monthly amount is prorated by days worked. Category "C" divides
                    ' it by 30 days, and any other category divides by the actual days of the
                    ' starting month. For example, 900 / 30 × 14 = 420.
                    If mTRA.CategoriaFactor.Trim = "C" Then
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * Diastrab
                    Else
                        .Item("45A").Total = (.Item("45A").Cap1 / DiasMes) * Diastrab
                    End If
                Else
                    ' With no capture, only company "006" with category "C" gets a calculated
                    ' amount. Every other worker stays at 0.
                    If mTRA.ClaveCompania.Trim = "006" Then
                        If mTRA.CategoriaFactor.Trim = "C" Then
                            UMA = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            VlrExe = UMA * Diastrab
                            ' The amount is 10% of the daily salary per day worked, capped at the
                            ' daily unit times the days. For example, a salary of 500 gives 50 ×
                            ' 14 = 700, which is kept because it is below 100 × 14 = 1400.
                            .Item("45A").Total = (mTRA.SueldoDiario * 0.1) * Diastrab
                            If .Item("45A").Total > VlrExe Then .Item("45A").Total = VlrExe
                        End If
                    End If
                End If

                ' Exento is forced to 0, so Gravado equals Total. Unlike p_45, this method adds
                ' nothing to PSGR or PGR1.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Computes concept 46. Nothing happens when gPARAMS02.Subsidio_Incap is 0.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                If gPARAMS02.Subsidio_Incap <> 0 Then '  0= Sin Definición  1=Gravado Total  2=Exceto
                    '------------- Calcula el Concepto --------------------------
                    If Not (.Item("46").Cap1 = 0) Then
                        ' The first non-zero captured value wins. Cap1 is read as days paid at 40%
                        ' of the daily salary: a salary of 300 and 5 days give 600. Cap2 is read
                        ' as days at the full salary, and Cap3 is a fixed amount. If all three are
                        ' zero, Total keeps its earlier value.
                        .Item("46").Total = mTRA.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf Not (.Item("46").Cap2 = 0) Then
                        .Item("46").Total = mTRA.SueldoDiario * .Item("46").Cap2
                    ElseIf Not (.Item("46").Cap3 = 0) Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    '-------- Exento o Gravado del Concepto
                    If gPARAMS02.Subsidio_Incap = 1 Then '1=Gravado Total
                        ' Only the settings 1 and 2 assign Exento and Gravado. Any other non-zero
                        ' setting still computes Total but leaves the split unchanged.
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then '2=Exceto
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Sets concept 50 from the first non-zero captured value, adds it to PGR1, and marks it fully
    ''' taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '------------- Calcula el Concepto --------------------------
                If Not (.Item("50").Cap1 = 0) Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf Not (.Item("50").Cap2 = 0) Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf Not (.Item("50").Cap3 = 0) Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' PGR1 receives whatever Total holds, even when no captured value was non-zero and
                ' Total kept an earlier value. Because PGR1 is increased rather than assigned, a
                ' repeated call adds the amount again.
                .Item("PGR1").Total += .Item("50").Total
                '-------- Exento o Gravado del Concepto
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 56B the same way as concept 50: first non-zero captured value, added to PGR1,
    ''' and fully taxable.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If Not (.Item("56B").Cap1 = 0) Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf Not (.Item("56B").Cap2 = 0) Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf Not (.Item("56B").Cap3 = 0) Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies Cap1 into 890Z only when it is captured. Otherwise the total is left as it was.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

#Region "Deducciones"

    ''' <summary>
    ''' Copies Cap1 into the deduction 590Z only when it is captured. Otherwise the total is left as
    ''' it was.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

#Region "I S R"

    ''' <summary>
    ''' Computes the withholding on profit-sharing amounts marked Reglamento 86 and stores the sum
    ''' in 51B. The method finds the extra tax that one month's share of each amount adds on top of
    ''' the monthly wage, then applies the resulting rate to the whole amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Dias As Integer
                Dim aDay As Double
                Dim aMonth As Double
                Dim SueldoD As Double
                Dim DiasInc31 As Double
                Dim DiasInc31A As Double
                Dim PTU As Double
                Dim PTUExento As Double
                Dim ISPTBase As Double
                Dim PJE As Double
                Dim Gva As Double
                Dim ISPT31 As Double
                Dim ISPT31A As Double
                Dim TablaISPT As CLS_IMPUESTOS
                Dim TablaISPTVieja As CLS_IMPUESTOS
                Dim ISPTSueldo As New CLS_IMPUESTOS
                Dim ISPT_1289 As New CLS_IMPUESTOS
                Dim ISPT_1289_2 As New CLS_IMPUESTOS


                Dias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly wage is fixed at 30 days of the daily salary, whatever the period
                ' length.
                SueldoD = mTRABAJADOR.SueldoDiario * 30
                ISPT31 = 0
                ISPT31A = 0

                ' This gives the baseline tax on the wage alone. Every increment below is measured
                ' against it.
                ISPTSueldo.CalculoReglamento113SinSubsEmp_(SueldoD)

                ' A captured 51B replaces the whole calculation with Cap1.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("08A").Reglamento = 86 Then
                        PTU = .Item("08A").Total
                        ' One month's share of the amount is PTU / 365 × 30.4. For example, 3650
                        ' gives 304.
                        PTUExento = ((PTU / 365) * 30.4)
                        ISPTBase = SueldoD + PTUExento
                        ISPT_1289_2.CalculoReglamento113SinSubsEmp_(ISPTBase)

                        ' Gva is the tax on wage plus share minus the tax on the wage alone. PJE
                        ' is that increment as a fraction of the share. For example, 1060 - 1000 =
                        ' 60, and 60 / 304 ≈ 0.197, so 3650 × 0.197 ≈ 720. A zero share skips the
                        ' division and contributes nothing.
                        Gva = ISPT_1289_2.ISPT - ISPTSueldo.ISPT
                        If Not PTUExento = 0 Then
                            PJE = Gva / PTUExento
                            ISPT31A = (PTU * PJE)
                        Else
                            ISPT31A = 0
                        End If
                    Else
                        ISPT31A = 0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' For concept 31, only the part above its exempt counterpart EX31 is
                        ' taxed. The same object is recalculated and read before the next concept
                        ' reuses it.
                        PTU = .Item("31").Total - .Item("EX31").Total
                        PTUExento = ((PTU / 365) * 30.4)
                        ISPTBase = SueldoD + PTUExento
                        ISPT_1289_2.CalculoReglamento113SinSubsEmp_(ISPTBase)

                        Gva = ISPT_1289_2.ISPT - ISPTSueldo.ISPT

                        If Not PTUExento = 0 Then
                            PJE = Gva / PTUExento
                            ISPT31 += (PTU * PJE)
                        Else
                            ISPT31 += 0
                        End If
                    Else
                        ISPT31 += 0
                    End If

                    ' Concept 31A is taxed on its full total and is added to ISPT31 together with
                    ' concept 31, while 08A was kept in ISPT31A.
                    If .Item("31A").Reglamento = 86 Then
                        PTU = .Item("31A").Total
                        PTUExento = ((PTU / 365) * 30.4)
                        ISPTBase = SueldoD + PTUExento
                        ISPT_1289_2.CalculoReglamento113SinSubsEmp_(ISPTBase)

                        Gva = ISPT_1289_2.ISPT - ISPTSueldo.ISPT
                        If Not PTUExento = 0 Then
                            PJE = Gva / PTUExento
                            ISPT31 += (PTU * PJE)
                        Else
                            ISPT31 += 0
                        End If
                    Else
                        ISPT31 += 0
                    End If

                    ' The total is the sum of both accumulators, floored at zero. A wage-only tax
                    ' above the combined tax therefore cannot produce a negative deduction.
                    .Item("51B").Total = ISPT31 + ISPT31A
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Hands the whole table-based ISR calculation to MOD_FUNCIONES with the same three arguments.
    ''' Errors are shown under this method's name.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes monthly-projected ISR (IMP1) and the salary credit (CRED), then nets them into 51
    ''' when tax is owed or into 51A when the result is negative. On the last period of the month it
    ''' settles against what was already withheld, and it can turn a negative tax into a refund in
    ''' 800.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mTAB As DataTable
                Dim LimS As Double
                Dim CuoF As Double
                Dim Exc As Double
                Dim ISR As Double
                'Proyección
                Dim FactorProyecta As Double = gPARAMS02.DiasProyecta

                Dim Diastrab As Double
                Dim Av As Double
                Dim DiasTrabTotal As Double
                Dim pgr1Proyectado As Double


                ' Days worked here include DIASC and do not add DIASO, unlike the voucher methods.
                ' Av repeats the same count for the month's earlier periods.
                Diastrab = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                Diastrab -= .Item("DAUS").Total

                Av = mANU("DVIG").AcumuladoMensual + mANU("SEPD").AcumuladoMensual + mANU("DPEND").AcumuladoMensual + mANU("DVAC").AcumuladoMensual + mANU("DIASC").AcumuladoMensual
                Av -= mANU("DAUS").AcumuladoMensual
                DiasTrabTotal = Diastrab + Av

                ' With no taxable income in PGR1 or PSGR, IMP1, SUBS and CRED are all set to zero.
                ' The method then goes straight to netting.
                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
                    'Proyección
                    If mPER.IsMesFin Then
                        ' On the month's last period, the base is the actual monthly income:
                        ' earlier PGR1 and PSGR plus the current ones, with no scaling.
                        pgr1Proyectado = IIf(Diastrab > 0, (mANU("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANU("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)
                    Else
                        ' Otherwise the income is divided by the month's accumulated worked days and scaled
                        ' to FactorProyecta days. For example, 6000 / 15 × 30.4 = 12160.
                        pgr1Proyectado = IIf(Diastrab > 0 And DiasTrabTotal > 0, ((mANU("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANU("PSGR").AcumuladoMensual + .Item("PSGR").Total) / DiasTrabTotal) * FactorProyecta, 0)
                    End If

                    ' A captured PGR1 (first non-zero of Cap1 to Cap3) replaces both the current
                    ' total and the projected base. The captured figure is then taxed as if it
                    ' were the monthly income.
                    If Not .Item("PGR1").Cap1 = 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        pgr1Proyectado = .Item("PGR1").Total
                    ElseIf Not .Item("PGR1").Cap2 = 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        pgr1Proyectado = .Item("PGR1").Total
                    ElseIf Not .Item("PGR1").Cap3 = 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        pgr1Proyectado = .Item("PGR1").Total
                    End If

                    ' All three tables are looked up by the same projected monthly base. The 113
                    ' table supplies the tax bracket and the 115 table supplies the credit.
                    Dim TI1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pgr1Proyectado)
                    Dim TI2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pgr1Proyectado)
                    Dim TI3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pgr1Proyectado)

                    LimS = TI1.LimiteInferior
                    CuoF = TI1.CuotaFija
                    Exc = TI1.Excedente / 100

                    ' Bracket tax is (base - lower limit) × excess percentage + fixed fee. For
                    ' example, (12160 - 10000) × 0.20 + 1000 = 1432.
                    ISR = (pgr1Proyectado - LimS) * Exc + CuoF

                    ' At month end the tax already withheld this month is subtracted. In any other
                    ' period the monthly tax is brought back to this period's days: 1432 / 30.4 ×
                    ' 15 ≈ 706.58.
                    If mPER.IsMesFin Then
                        ISR -= mANU("IMP1").AcumuladoMensual
                    Else
                        ISR = (ISR / FactorProyecta) * Diastrab
                    End If
                    .Item("IMP1").Total = ISR
                    If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1
                    .Item("SUBS").Total = 0

                    'calculo de credito salario

                    Dim Subsidio = TI3.CuotaFija
                    ' The credit takes the table's fixed amount. At month end the credit already
                    ' granted is subtracted before the daily proration.
                    If mPER.IsMesFin Then
                        Subsidio -= mANU("CRED").AcumuladoMensual

                        'La proyección del Crédito al Salario se realiza de forma diaria para todos los periodos
                        Subsidio = Subsidio / mPER.Dias * Diastrab
                    Else
                        ' Outside month end the credit is prorated like the tax. For example, 400
                        ' / 30.4 × 15 ≈ 197.37.
                        Subsidio = Subsidio / FactorProyecta * Diastrab
                    End If

                    .Item("CRED").Total = Subsidio
                    If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If
                Dim ISRA As Double
                ' A positive net goes to 51 and a negative net goes to 51A, keeping its sign. When
                ' the net is exactly zero, neither total is changed.
                ISRA = .Item("IMP1").Total - .Item("CRED").Total

                If ISRA > 0 Then
                    .Item("51").Total = ISRA
                    .Item("51A").Total = 0
                ElseIf ISRA < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ISRA
                End If

                ' This settlement runs only at month end and only when PERC has a positive total.
                If mPER.IsMesFin And .Item("PERC").Total > 0 Then


                    Dim DiasMes As Integer = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

                    Dim DiasTrabAcum As Double = 0
                    ' The settlement day count covers the current and earlier periods. It leaves
                    ' out DIASC and subtracts DAUS plus the absolute value of DINCAP, so
                    ' incapacity days reduce the count whichever sign they were stored with.
                    DiasTrabAcum += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    DiasTrabAcum -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)

                    DiasTrabAcum += mANU("DVIG").AcumuladoMensual + mANU("SEPD").AcumuladoMensual + mANU("DPEND").AcumuladoMensual + mANU("DVAC").AcumuladoMensual
                    DiasTrabAcum -= mANU("DAUS").AcumuladoMensual + IIf(mANU("DINCAP").AcumuladoMensual < 0, mANU("DINCAP").AcumuladoMensual * -1, mANU("DINCAP").AcumuladoMensual)

                    ' For a worker allowed refunds, a negative tax is moved to 800 as a positive
                    ' amount. 51A becomes the credit prorated over the month's actual days and
                    ' negated. For example, 400 / 31 × 28 ≈ 361.29 gives 51A ≈ -361.29.
                    If mTRA.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = (((.Item("CRED").Total) / DiasMes) * DiasTrabAcum) * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf Not mTRA.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        ' Without refund permission, a negative tax wipes out the tax, the credit
                        ' and both net concepts.
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If

                End If

                ' Captured 51 and 51A are applied last and override everything above. Because 51A
                ' is checked second, capturing both leaves 51 at zero and 51A at its Cap1.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects ISR across the rest of the month's pay sequences. The tax and credit still owed are
    ''' spread evenly over the current sequence and the ones remaining. Only PGR1 is used, and PSGR
    ''' is not read.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' Obtener los restantes de semanas para proyectar pgr1
                Dim SecuenciasReales As Integer = (mPER.SecuenciasMes - mPER.SecuenciaActual) + 1
                ' The current sequence counts as one of those remaining. For example, 4 sequences
                ' with the 2nd current gives 3. A sequence past the month's count is clamped to 1
                ' to avoid dividing by zero or a negative.
                If SecuenciasReales <= 0 Then SecuenciasReales = 1

                Dim pgr1 As Double

                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    pgr1 = .Item("PGR1").Total
                Else
                    ' The monthly base assumes each remaining sequence repeats the current income.
                    ' For example, 2000 × 3 + 2000 already accumulated = 8000. A captured PGR1 is
                    ' taken as the full monthly base instead.
                    pgr1 = (.Item("PGR1").Total * SecuenciasReales) + mANU("PGR1").AcumuladoMensual
                End If

                ' With no positive PGR1 total, IMP1, CRED and SUBS are zeroed. The netting below
                ' then leaves 51 and 51A untouched because the net is zero.
                If .Item("PGR1").Total > 0 Then
                    Dim ti1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pgr1)
                    Dim ti2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pgr1)
                    Dim ti3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pgr1)
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        Dim LimS As Double = ti1.LimiteInferior
                        Dim CuoF As Double = ti1.CuotaFija
                        Dim Exc As Double = ti1.Excedente / 100
                        Dim ISR As Double = (pgr1 - LimS) * Exc + CuoF
                        ' The monthly bracket tax minus the tax already withheld this month is
                        ' what still has to be withheld over the remaining sequences.
                        .Item("IMP1").Total = ISR - mANU("IMP1").AcumuladoMensual
                    End If
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        Dim Credito As Double = ti3.CuotaFija
                        .Item("CRED").Total = Credito - mANU("CRED").AcumuladoMensual
                    End If
                    ' Captured values are divided as well, so Cap1 of IMP1 or CRED is read as the
                    ' amount left for the month. For example, (900 - 200) / 3 ≈ 233.33 for this
                    ' sequence.
                    .Item("IMP1").Total = .Item("IMP1").Total / SecuenciasReales
                    .Item("CRED").Total = .Item("CRED").Total / SecuenciasReales
                    '----------------------------------------------------Crédito Salario

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If
                Dim ISRA As Double
                ISRA = .Item("IMP1").Total - .Item("CRED").Total
                If ISRA > 0 Then
                    .Item("51").Total = ISRA
                    .Item("51A").Total = 0
                ElseIf ISRA < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ISRA
                End If
                ' A captured 51 uses the first non-zero of Cap1 to Cap3 and zeroes 51A. If all
                ' three are zero, 51 keeps its calculated value but 51A is still cleared.
                If .Item("51").Capturado Then
                    If Not .Item("51").Cap1 = 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf Not .Item("51").Cap2 = 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf Not .Item("51").Cap3 = 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If
                ' A captured 51A is handled the same way and is checked after 51. If both are
                ' flagged, 51 ends at zero.
                If .Item("51A").Capturado Then
                    If Not .Item("51A").Cap1 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf Not .Item("51A").Cap2 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf Not .Item("51A").Cap3 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Hands the calculation to MOD_FUNCIONES together with the Operacion text, which this method
    ''' passes through without reading it.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            Call MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function
#End Region
#End Region
#End Region

End Class
