' Works out payroll concepts for one worker and period in a shared concepts collection, each keyed
' by a code such as "45A", "51" or "PGR1". The perception methods set a concept's Total, Exento
' and Gravado, and most of them also add Total to "PGR1". The d_51 methods then read "PGR1", look
' up tax and subsidy tables, and split the net of "IMP1" minus "CRED" between "51" and "51A". They
' differ in how they project the period base onto a month. Because "PGR1" only accumulates,
' perceptions must run before a d_51 method or they are left out of its base.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Data.SqlClient
Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO
    ''' <summary>
    ''' Caps the captured or computed "45A" amount at the minimum-salary limit for the current days
    ''' and adds it to "PGR1", treating it as fully taxed. Any exception is shown in a message box
    ''' and not rethrown, so the caller keeps going with whatever totals were already written.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO
                ' Total is reset first so that an exception later in the method leaves "45A" at 0
                ' and not at a value from an earlier run.
                .Item("45A").Total = 0

                Dim dias As Double
                Dim DIAS_ACTUAL, DIAS_ANTERIOR, TOTAL_DIAS As Double
                TRABAJADOR.LoadKardexBasico()
                dias = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                ' Current-period days are DVIG + DVAC + SEPD + DPEND, minus the DAUS absences that
                ' DIASO does not cover. For example, 15 + 0 + 0 + 0 − (2 − 1) gives 14 days.
                DIAS_ACTUAL = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DIAS_ACTUAL -= (.Item("DAUS").Total - .Item("DIASO").Total)

                DIAS_ANTERIOR = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
                DIAS_ANTERIOR -= (ANUALES.Item("DAUS").AcumuladoMensual + ANUALES.Item("DIASO").AcumuladoMensual)
                TOTAL_DIAS = DIAS_ACTUAL + DIAS_ANTERIOR

                Dim SALARIO_MINIMO, Limite As Double
                SALARIO_MINIMO = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                ' The ceiling scales with current days only. For example, a minimum salary of 200
                ' and 14 days gives a limit of 2800.
                Limite = SALARIO_MINIMO * DIAS_ACTUAL
                ' A captured value (Cap1) takes priority. Otherwise the amount is 10% of daily
                ' salary times current days, for example 500 × 14 × 0.1 = 700. The cap below
                ' applies in both cases.
                If .Item("45A").Capturado = True Then
                    .Item("45A").Total = .Item("45A").Cap1
                Else
                    .Item("45A").Total = TRABAJADOR.SueldoDiario * DIAS_ACTUAL * 0.1
                End If
                If .Item("45A").Total > Limite Then .Item("45A").Total = Limite
                ' Adds to the running "PGR1" base, so calling this method twice for the same
                ' worker and period counts "45A" twice.
                .Item("PGR1").Total += .Item("45A").Total

                ' With Exento fixed at 0, Gravado always equals Total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets "46" only when gPARAMS02.Subsidio_Incap is nonzero. The amount is not added to "PGR1".
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If gPARAMS02.Subsidio_Incap <> 0 Then
                    ' The first nonzero capture wins. Cap1 is a day count paid at 40% of daily
                    ' salary (500 × 0.4 × 3 = 600). Cap2 is a day count at the full daily salary.
                    ' Cap3 is a fixed amount. If all three are 0, Total keeps its earlier value.
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = TRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = TRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' A setting of 1 makes the whole amount Gravado. Any other nonzero setting
                    ' makes it all Exento.
                    .Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, .Item("46").Total)
                    .Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, .Item("46").Total, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes "50" from the first nonzero capture, in the order Cap1, Cap2, Cap3, and adds it to
    ''' "PGR1" as fully taxed. When all captures are 0, Total is not reset, and its existing value
    ''' is still added to "PGR1".
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' Same accumulation rule as the other perceptions: this must run once per
                ' calculation and before the d_51 methods read "PGR1".
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same capture order and "PGR1" accumulation as "50", applied to "56B". The annual, balance
    ''' and overtime collections are accepted but not read.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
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
    ''' Computes "51B" as the extra tax on amounts spread over a month, using a rate derived from
    ''' two table calculations. It runs one calculation on a 30-day salary base (impuesto1) and one
    ''' on that base plus the spread amount (impuesto2). The difference between them, divided by the
    ''' spread amount, gives the rate applied to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim impuesto1 As New CLS_IMPUESTOS
        Dim impuesto2 As New CLS_IMPUESTOS
        Dim impuesto3 As New CLS_IMPUESTOS
        Try

            With mCONCEPTOS
                Dim dias As Integer
                dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim PGR As Double
                Dim PTU As Double
                Dim AGUINALDO As Double
                Dim DIFERENCIA As Double
                Dim TASA_PROMEDIO As Double
                Dim DIAS_PROMEDIOS As Double

                ' Monthly base is 30 days of daily salary, for example 500 × 30 = 15000. impuesto1
                ' holds the tax on this base, and every branch below subtracts that tax from its
                ' own result.
                PGR = mTRABAJADOR.SueldoDiario * 30

                AGUINALDO = 0

                PTU = 0

                impuesto1.CalculoReglamento113_(PGR)
                ' A captured "51B" uses Cap1 as is and skips all of the spreading below.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    If .Item("08A").Reglamento = 86 Then 'aplica reglamento art 86.
                        Dim AG = .Item("08A").Total
                        ' Spreads the yearly amount over an average month. For example, 3650 / 365
                        ' × 30.4 = 304, so CALCULO = 15000 + 304.
                        DIAS_PROMEDIOS = AG / 365 * 30.4
                        Dim CALCULO = PGR + DIAS_PROMEDIOS
                        impuesto2.CalculoReglamento113_(CALCULO)
                        ' impuesto2 is recalculated in each branch before its ISPT is read, so
                        ' reusing the same object for all three concepts does not carry values
                        ' over between them.
                        DIFERENCIA = impuesto2.ISPT - impuesto1.ISPT
                        ' A zero spread amount gives a zero result instead of a division by zero.
                        ' With a difference of 30 on 304, the rate is about 0.0987, and 3650 ×
                        ' 0.0987 ≈ 360.
                        If DIAS_PROMEDIOS <> 0 Then
                            TASA_PROMEDIO = DIFERENCIA / DIAS_PROMEDIOS
                            PTU = AG * TASA_PROMEDIO
                        Else
                            PTU = 0
                        End If

                    Else
                        PTU = 0
                    End If

                    If .Item("31").Reglamento = 86 Then 'aplica reglamento art 86.
                        ' For "31" only the part not covered by "EX31" is spread. "31A" below uses
                        ' its full Total.
                        Dim PT = .Item("31").Total - .Item("EX31").Total
                        DIAS_PROMEDIOS = PT / 365 * 30.4
                        Dim CALCULO = PGR + DIAS_PROMEDIOS
                        impuesto2.CalculoReglamento113_(CALCULO)
                        DIFERENCIA = impuesto2.ISPT - impuesto1.ISPT
                        If DIAS_PROMEDIOS <> 0 Then
                            TASA_PROMEDIO = DIFERENCIA / DIAS_PROMEDIOS
                            ' Results for "31" and "31A" add together, while the "08A" result is
                            ' stored separately in PTU. All three end up summed in "51B".
                            AGUINALDO += PT * TASA_PROMEDIO
                        Else
                            AGUINALDO += 0
                        End If

                    Else
                        AGUINALDO += 0
                    End If

                    If .Item("31A").Reglamento = 86 Then 'aplica reglamento art 86.
                        Dim PT = .Item("31A").Total
                        DIAS_PROMEDIOS = PT / 365 * 30.4
                        Dim CALCULO = PGR + DIAS_PROMEDIOS
                        impuesto2.CalculoReglamento113_(CALCULO)
                        DIFERENCIA = impuesto2.ISPT - impuesto1.ISPT
                        If DIAS_PROMEDIOS <> 0 Then
                            TASA_PROMEDIO = DIFERENCIA / DIAS_PROMEDIOS
                            AGUINALDO += PT * TASA_PROMEDIO
                        Else
                            AGUINALDO += 0
                        End If

                    Else
                        AGUINALDO += 0
                    End If


                    .Item("51B").Total = AGUINALDO + PTU
                    ' A negative sum, which can happen if a table difference is negative, is
                    ' floored to 0.
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes tax and subsidy directly from the period's named table on this period's "PGR1"
    ''' only, with no monthly projection. Overridable so that a derived formula class can replace
    ''' it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            Dim CCOL As CLS_COLLECTION_CONCEPTOS
            Dim PGR1 As Double
            Dim IMPUESTO As Double
            Dim SUBSIDIO As Double
            Dim NET As Double
            Dim PERIODO As CLS_PERIODO

            TRABAJADOR = mTRABAJADOR
            CCOL = mCONCEPTOS
            PERIODO = mPERIODO
            PGR1 = CCOL.Item("PGR1").Total
            IMPUESTO = 0
            SUBSIDIO = 0
            ' A zero or negative base skips both table lookups, so "IMP1", "CRED", and therefore
            ' "51" and "51A", all end up 0.
            If PGR1 > 0 Then
                IMPUESTO = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
                SUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
            End If

            CCOL.Item("IMP1").Total = IMPUESTO
            CCOL.Item("CRED").Total = SUBSIDIO
            NET = CCOL.Item("IMP1").Total - CCOL.Item("CRED").Total

            ' A positive net is withheld as 51. A negative net is stored as a negative 51A. A net
            ' of exactly 0 sets both to 0.
            If NET > 0 Then
                CCOL.Item("51").Total = NET
                CCOL.Item("51A").Total = 0
            Else
                CCOL.Item("51").Total = 0
                CCOL.Item("51A").Total = NET
            End If

            ' A captured "51" replaces the computed split with the first nonzero of Cap1, Cap2 and
            ' Cap3 and clears "51A". If every capture is 0, "51" keeps the computed net.
            If CCOL.Item("51").Capturado = True Then
                CCOL.Item("51A").Total = 0
                If CCOL.Item("51").Cap1 <> 0 Then
                    CCOL.Item("51").Total = CCOL.Item("51").Cap1
                ElseIf CCOL.Item("51").Cap2 <> 0 Then
                    CCOL.Item("51").Total = CCOL.Item("51").Cap2
                ElseIf CCOL.Item("51").Cap3 <> 0 Then
                    CCOL.Item("51").Total = CCOL.Item("51").Cap3
                End If
            End If

            ' Checked after "51", so when both are captured "51A" wins and "51" ends up 0.
            If CCOL.Item("51A").Capturado = True Then
                CCOL.Item("51").Total = 0
                If CCOL.Item("51A").Cap1 <> 0 Then
                    CCOL.Item("51A").Total = CCOL.Item("51A").Cap1
                ElseIf CCOL.Item("51A").Cap2 <> 0 Then
                    CCOL.Item("51A").Total = CCOL.Item("51A").Cap2
                ElseIf CCOL.Item("51A").Cap3 <> 0 Then
                    CCOL.Item("51A").Total = CCOL.Item("51A").Cap3
                End If
            End If


        Catch ex As Exception
            ' The message includes the worker's Clave to show which worker failed.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Projects the period base to a month of gPARAMS02.DiasProyecta days, applies table 113 for
    ''' tax and table 115 for subsidy, then scales both back to the days actually worked. On the
    ''' month-end period it uses the real monthly sum instead and subtracts the tax and subsidy
    ''' already taken earlier in the month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            With mCONCEPTOS
                Dim ANTES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO
                TRABAJADOR = mTRABAJADOR
                Dim diasp As Double = gPARAMS02.DiasProyecta
                Dim ACTUAL As Double
                Dim ANTERIOR As Double
                Dim TOTAL As Double

                ' Worked days also count DIASC here, and subtract all of DAUS with no DIASO
                ' offset. ANTERIOR applies the same formula to the month's accumulated values and
                ' is not used after TOTAL.
                ACTUAL = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total 'DIAS TRABAJADOS
                ACTUAL -= (.Item("DAUS").Total)
                ANTERIOR = ANTES.Item("DVIG").AcumuladoMensual + ANTES.Item("SEPD").AcumuladoMensual + ANTES.Item("DPEND").AcumuladoMensual + ANTES.Item("DVAC").AcumuladoMensual + ANTES.Item("DIASC").AcumuladoMensual
                ANTERIOR -= (ANTES.Item("DAUS").AcumuladoMensual)
                TOTAL = ACTUAL + ANTERIOR

                Dim PGR1 As Double
                If .Item("PGR1").Total > 0 Then

                    If PERIODO.IsMesFin Then
                        ' Month-end base is the real monthly sum, meaning accumulated plus current
                        ' "PGR1". In other periods the base is extrapolated: with no earlier
                        ' PGR1_anterior, 7000 over 7 days × 30.4 gives 30400. Zero current days
                        ' give a base of 0.
                        PGR1 = IIf(ACTUAL > 0, (ANTES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total), 0)
                    Else
                        PGR1 = IIf(ACTUAL > 0, ((TRABAJADOR.PGR1_anterior + .Item("PGR1").Total) / ACTUAL * diasp), 0)
                    End If
                    ' A nonzero capture on "PGR1" overwrites both the stored Total and the base
                    ' used for the tables, so the days projection above is discarded.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        PGR1 = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        PGR1 = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        PGR1 = .Item("PGR1").Total
                    End If

                    Dim TABLA_IMP113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                    Dim TABLA_IMP114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                    Dim TABLA_IMP115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                    Dim LimIto As Double
                    Dim _Cuota_Fija As Double
                    Dim _Excedente As Double
                    Dim _Couta As Double
                    LimIto = TABLA_IMP113.LimiteInferior

                    _Cuota_Fija = TABLA_IMP113.CuotaFija
                    _Excedente = TABLA_IMP113.Excedente / 100
                    ' Tax is (base − lower limit) × rate% + fixed fee. For example, base 30400,
                    ' limit 10000, 10% and fee 500 give 20400 × 0.1 + 500 = 2540.
                    _Couta = (PGR1 - LimIto) * _Excedente + _Cuota_Fija

                    If PERIODO.IsMesFin Then
                        _Couta -= ANTES.Item("IMP1").AcumuladoMensual
                    Else
                        ' Outside month end, the monthly tax is turned into a daily tax and
                        ' multiplied by current days: 2540 / 30.4 × 7 ≈ 584.87. At month end, tax
                        ' already accumulated for the month is subtracted instead.
                        _Couta = (_Couta / diasp) * ACTUAL
                    End If
                    .Item("IMP1").Total = _Couta

                    If .Item("IMP1").Capturado Then .Item("IMP1").Total = .Item("IMP1").Cap1

                    ' "SUBS" is always cleared here. The subsidy taken from table 115's CuotaFija
                    ' goes to "CRED".
                    .Item("SUBS").Total = 0
                    Dim SUBS As Double = TABLA_IMP115.CuotaFija
                    If PERIODO.IsMesFin Then
                        SUBS -= ANTES.Item("CRED").AcumuladoMensual
                        ' At month end, the subsidy left after the accumulated "CRED" is prorated
                        ' by current days over PERIODO.Dias. Otherwise the full table subsidy is
                        ' prorated over diasp.
                        SUBS = (SUBS / PERIODO.Dias) * ACTUAL
                    Else
                        SUBS = (SUBS / diasp) * ACTUAL
                    End If
                    .Item("CRED").Total = SUBS

                    If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                Dim NET As Double

                NET = .Item("IMP1").Total - .Item("CRED").Total


                If NET > 0 Then
                    .Item("51").Total = NET
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = NET
                End If

                ' Unlike the table-based method, only Cap1 is used for captured "51" and "51A".
                ' Because "51A" is checked last, it wins when both are captured.
                If .Item("51").Capturado = True Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado = True Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month by assuming each remaining pay sequence repeats this period's "PGR1". It
    ''' computes the monthly tax and subsidy, subtracts what was already accumulated this month, and
    ''' spreads the rest evenly over the remaining sequences.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            With mCONCEPTOS
                Dim ANTES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO
                TRABAJADOR = mTRABAJADOR

                Dim SECUENCIAS_RESTANTES As Integer
                ' Remaining sequences include the current one. For example, 4 per month with
                ' current 2 gives 3. The value is kept at least 1 so the final division is never
                ' by zero or a negative number.
                SECUENCIAS_RESTANTES = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                If SECUENCIAS_RESTANTES <= 0 Then SECUENCIAS_RESTANTES = 1

                Dim PGR1 As Double
                If .Item("PGR1").Capturado = True Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    PGR1 = .Item("PGR1").Total
                Else
                    ' For example, current 5000 × 3 remaining + 5000 accumulated gives a projected
                    ' monthly base of 20000.
                    PGR1 = (.Item("PGR1").Total * SECUENCIAS_RESTANTES) + ANTES.Item("PGR1").AcumuladoMensual
                End If

                ' The gate tests this period's "PGR1" Total, not the projected base, so a worker
                ' with nothing this period gets 0 even if the month has earlier income.
                If .Item("PGR1").Total > 0 Then
                    Dim TABLA_IMP113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                    Dim TABLA_IMP114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                    Dim TABLA_IMP115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        Dim LimIto As Double
                        Dim _Cuota_Fija As Double
                        Dim _Excedente As Double
                        Dim _Couta As Double
                        LimIto = TABLA_IMP113.LimiteInferior

                        _Cuota_Fija = TABLA_IMP113.CuotaFija
                        _Excedente = TABLA_IMP113.Excedente / 100
                        _Couta = (((PGR1 - LimIto) * _Excedente) + _Cuota_Fija)

                        ' Subtracts tax already accumulated this month, so the result is what is
                        ' still owed for the month.
                        .Item("IMP1").Total = _Couta - ANTES.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else

                        Dim SUBSIDIO As Double
                        SUBSIDIO = TABLA_IMP115.CuotaFija
                        .Item("CRED").Total = SUBSIDIO - ANTES.Item("CRED").AcumuladoMensual
                    End If

                    ' The division also applies to captured "IMP1" and "CRED" values, so a capture
                    ' is read as a remaining-month amount, not a per-period amount.
                    .Item("IMP1").Total = .Item("IMP1").Total / SECUENCIAS_RESTANTES
                    .Item("CRED").Total = .Item("CRED").Total / SECUENCIAS_RESTANTES
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                Dim NET As Double
                NET = .Item("IMP1").Total - .Item("CRED").Total
                If NET > 0 Then
                    .Item("51").Total = NET
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = NET
                End If

                ' Captured "51" and "51A" use the first nonzero of Cap1, Cap2 and Cap3. "51A" is
                ' checked last and wins when both are captured.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month for weekly or fortnightly periods by adding daily salary for the days not
    ''' yet paid. It prorates tax and subsidy by this period's days, and at month end it prorates
    ''' any negative net by days worked in the month. Categories other than "SEMANAL" and
    ''' "QUINCENAL" leave "IMP1" and "CRED" uncomputed, so they keep whatever Total they already
    ''' had.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            With mCONCEPTOS
                Dim ANTES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO
                TRABAJADOR = mTRABAJADOR

                Dim Val1 As Double
                Dim Val2 As Integer

                Dim SECUENCIAS_RESTANTES As Double
                SECUENCIAS_RESTANTES = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                If SECUENCIAS_RESTANTES <= 0 Then SECUENCIAS_RESTANTES = 1

                Dim LIMITE_DIAS_A_MES, Limite As Integer
                ' Days per period are 7 for "SEMANAL" and 15 for anything else. For example,
                ' weekly with 4 sequences and current sequence 2 gives 3 remaining sequences.
                LIMITE_DIAS_A_MES = IIf(PERIODO.Categoria = "SEMANAL", 7, 15)
                Dim DIAS_TRABAJADOS As Double
                ' Future unpaid days exclude the current period: 3 × 7 − 7 = 14.
                ' DIAS_TRABAJADOS_ACTUAL keeps the current period, giving 21. Both are 0 at month
                ' end, where they are not used as divisors.
                DIAS_TRABAJADOS = IIf(PERIODO.IsMesFin, 0, SECUENCIAS_RESTANTES * LIMITE_DIAS_A_MES)
                If DIAS_TRABAJADOS > 0 Then DIAS_TRABAJADOS -= LIMITE_DIAS_A_MES
                Dim DIAS_TRABAJADOS_ACTUAL As Double
                DIAS_TRABAJADOS_ACTUAL = IIf(PERIODO.IsMesFin, 0, SECUENCIAS_RESTANTES * LIMITE_DIAS_A_MES)

                ' Full-month days used for the month-end proration, for example 4 × 7 = 28.
                Limite = PERIODO.SecuenciasMes * LIMITE_DIAS_A_MES

                ' Val1 is current days (DVIG + SEPD + DVAC). Val2 adds the accumulated month to it
                ' and is rounded by CInt. Val2 + Val1 = 0 is used below to mean no days at all,
                ' which gives zero tax and subsidy.
                Val1 = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total
                Val2 = CInt(Val1 + ANTES.Item("DVIG").AcumuladoMensual + ANTES.Item("SEPD").AcumuladoMensual + ANTES.Item("DVAC").AcumuladoMensual)

                Dim PGR1 As Double
                If .Item("PGR1").Capturado = True Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    PGR1 = .Item("PGR1").Total
                Else
                    ' The base is real income so far plus daily salary for future days. For
                    ' example, 3500 current + 3500 accumulated + 500 × 14 = 14000.
                    PGR1 = (.Item("PGR1").Total + ANTES.Item("PGR1").AcumuladoMensual + (TRABAJADOR.SueldoDiario * DIAS_TRABAJADOS))
                End If

                If .Item("PGR1").Total > 0 Then

                    Dim TABLA_IMP113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                    Dim TABLA_IMP114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                    Dim TABLA_IMP115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1

                    Else
                        Dim LimIto As Double
                        Dim _Cuota_Fija As Double
                        Dim _Excedente As Double
                        Dim _Couta As Double
                        LimIto = TABLA_IMP113.LimiteInferior

                        _Cuota_Fija = TABLA_IMP113.CuotaFija
                        _Excedente = TABLA_IMP113.Excedente / 100
                        _Couta = ((PGR1 - LimIto) * _Excedente) + _Cuota_Fija


                        If PERIODO.Categoria = "SEMANAL" Then
                            If PERIODO.IsMesFin Then
                                If (Val2 + Val1) = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = _Couta - ANTES.Item("IMP1").AcumuladoMensual
                                End If
                            Else
                                If (Val2 + Val1) = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    ' A weekly period outside month end takes what is left of the
                                    ' monthly tax after accumulated "IMP1", divides it over the
                                    ' days from now to month end, and charges this period's days.
                                    ' For example, (2000 − 500) / 21 × 7 = 500.
                                    .Item("IMP1").Total = ((_Couta - ANTES.Item("IMP1").AcumuladoMensual) / DIAS_TRABAJADOS_ACTUAL) * Val1
                                End If
                            End If
                        End If

                        If PERIODO.Categoria = "QUINCENAL" Then
                            If PERIODO.IsMesFin Then
                                If (Val2 + Val1) = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = _Couta - ANTES.Item("IMP1").AcumuladoMensual
                                End If
                            Else
                                If (Val2 + Val1) = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    ' The fortnightly branch does not subtract accumulated "IMP1"
                                    ' before prorating, unlike the weekly branch. Only the
                                    ' month-end period subtracts it.
                                    .Item("IMP1").Total = (_Couta / DIAS_TRABAJADOS_ACTUAL) * Val1
                                End If
                            End If
                        End If
                    End If

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else

                        Dim SUBSIDIO As Double
                        SUBSIDIO = TABLA_IMP115.CuotaFija
                        If SUBSIDIO > 0 Then
                            If PERIODO.Categoria = "SEMANAL" Then
                                If PERIODO.IsMesFin = True Then
                                    If (Val2 + Val1) = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = SUBSIDIO - ANTES.Item("CRED").AcumuladoMensual
                                    End If

                                Else
                                    If (Val2 + Val1) = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        ' Subsidy follows the same proration as tax: accumulated
                                        ' "CRED" is subtracted for weekly periods, and not for
                                        ' fortnightly periods outside month end.
                                        .Item("CRED").Total = ((SUBSIDIO - ANTES.Item("CRED").AcumuladoMensual) / DIAS_TRABAJADOS_ACTUAL) * Val1
                                    End If
                                End If
                            End If
                            If PERIODO.Categoria = "QUINCENAL" Then
                                If PERIODO.IsMesFin = True Then
                                    If (Val2 + Val1) = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = SUBSIDIO - ANTES.Item("CRED").AcumuladoMensual
                                    End If
                                Else
                                    If (Val2 + Val1) = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = (SUBSIDIO / DIAS_TRABAJADOS_ACTUAL) * Val1
                                    End If
                                End If
                            End If
                        Else
                            ' When the table gives no subsidy, a positive subsidy already paid
                            ' this month is reversed by storing its negative in "CRED".
                            .Item("CRED").Total = 0
                            If ANTES.Item("CRED").AcumuladoMensual > 0 Then
                                .Item("CRED").Total = ANTES.Item("CRED").AcumuladoMensual * -1
                            End If
                        End If
                    End If

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

                Dim NET As Double
                NET = .Item("IMP1").Total - .Item("CRED").Total
                If NET > 0 Then
                    .Item("51").Total = NET
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = NET


                End If

                ' Outside month end, a negative or zero net is not paid out. "51" and "51A" are
                ' cleared and "CRED" is set equal to "IMP1" so the two cancel.
                If PERIODO.IsMesFin = False And .Item("51A").Total <> 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                    .Item("CRED").Total = .Item("IMP1").Total
                End If

                If PERIODO.IsMesFin = True And .Item("51A").Total < 0 Then
                    ' At month end, a negative "51A" is scaled by days worked over full-month
                    ' days. For example, −200 × 14 / 28 = −100. The day count includes accumulated
                    ' DVIG and SEPD plus Val1, which itself includes DVAC.
                    .Item("51A").Total = (.Item("51A").Total / Limite) * (ANTES.Item("DVIG").AcumuladoMensual + ANTES.Item("SEPD").AcumuladoMensual + Val1)
                End If


                ' Captures are applied after the proration, so a captured "51" or "51A" is taken
                ' as is. "51A" is checked last and wins when both are captured.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If

                    .Item("51").Total = 0
                End If


            End With


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
