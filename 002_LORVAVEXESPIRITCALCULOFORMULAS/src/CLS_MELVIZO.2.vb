' Computes the amounts of individual earnings concepts for one worker and period. Each method
' reads the captured inputs Cap1, Cap2, Cap3 and the Capturado flag of a concept, keyed by its
' code in mCONCEPTOS, and writes back that concept's Total, Exento and Gravado. The methods share
' state only through that collection and the global gPARAMS02 parameters: they add into
' accumulator concepts such as PGR1, EXEN, EX17 and EX21, and some read totals that others
' produce, so p_20 and p_20A must run before the proportional prima vacacional reads "20" and
' "20A". Caps on Exento come from GetSalarioMinimo_ and, for concept 21, from the annual
' collection's running EX21 amount. Every method catches its own exception and shows it in a
' message box, so any updates made before the failure stay in place.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Cap1 is taken as the Gravado part and Cap2 as the Exento part, and Total is their sum. For
    ''' example, Cap1 500 and Cap2 200 give Total 700, add 500 to PGR1 and add 200 to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Gravado As Double
                Dim Exento As Double
                ' The locals start at 0, so an input left at zero contributes nothing rather than
                ' keeping an older value.
                If .Item("14").Cap1 <> 0 Then
                    Gravado = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    Exento = .Item("14").Cap2
                End If
                .Item("14").Total = Gravado + Exento
                ' Only the Gravado part goes into PGR1 here; the Exento part is tallied separately
                ' in EXEN.
                .Item("PGR1").Total += Gravado
                .Item("EXEN").Total += Exento
                .Item("14").Exento = Exento
                .Item("14").Gravado = Gravado
            End With
        Catch ex As Exception
            ' The exception is swallowed after the message, and accumulator additions done before
            ' the failing line are not rolled back.
            Windows.Forms.MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Each Cap1 unit pays twice the daily salary. For example, Cap1 3 with SueldoDiario 400 gives
    ''' 3 × 800 = 2400.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured with Cap1 zero, Total is forced to 0. When not captured, Total is
                ' still computed from Cap1, which gives 0 if Cap1 is 0.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("PGR1").Total += .Item("15").Total
                ' Exento is fixed at zero, so the whole Total is Gravado and all of it is added to
                ' PGR1 above.
                .Item("15").Exento = 0#
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' CotaSup is SalMin × 0.2 / 8.33 × 100, about 2.4 times SalMin; with SalMin
                    ' 100 it is 240.10. It is the daily-salary threshold used below.
                    Dim SalMin As Double = gPARAMS02.SalarioMinimoDf
                    Dim CotaSup As Double = SalMin * 0.2 / 8.33 * 100
                    ' Captured amounts are taken in priority order Cap1, Cap2, Cap3. If the
                    ' concept is not captured, or all three are zero, Total keeps whatever value
                    ' it already held.
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1
                        ElseIf .Item("16").Cap2 <> 0 Then
                            .Item("16").Total = .Item("16").Cap2
                        ElseIf .Item("16").Cap3 <> 0 Then
                            .Item("16").Total = .Item("16").Cap3
                        End If
                    End If
                    ' This applies only when the trimmed TipoTrabajador starts with "S" and the
                    ' daily salary is above CotaSup. It pays 20% of SalMin per DVIG day, so SalMin
                    ' 100 and DVIG 15 give 300. With Cap1 set, this is added to the captured
                    ' amount; otherwise it replaces Total, including any amount taken from Cap2 or
                    ' Cap3.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And mTRABAJADOR.SueldoDiario > CotaSup Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total += SalMin * 0.2 * .Item("DVIG").Total
                        Else
                            .Item("16").Total = SalMin * 0.2 * .Item("DVIG").Total
                        End If
                    End If
                    .Item("PGR1").Total += .Item("16").Total
                    ' Exento is zero, so the whole Total counts as Gravado.
                    .Item("16").Exento = 0#
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' SALB is the per-unit base returned by GetSalarioMinimo_, and it sets the
                    ' caps on Exento below.
                    Dim SALB As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Total and PGR1 change only when captured. PGR1 receives the full Total, and
                    ' the Exento part is tallied separately in EX17.
                    If .Item("17B").Capturado Then
                        .Item("17B").Total = .Item("17B").Cap1
                        .Item("PGR1").Total += .Item("17B").Total
                    End If
                    ' Both parts are reset first, so a zero Total leaves Exento and Gravado at
                    ' zero.
                    .Item("17B").Exento = 0.0
                    .Item("17B").Gravado = 0.0
                    If .Item("17B").Total <> 0 Then
                        ' The Cap1 value chooses the cap: below 2 it is 5 × SALB, otherwise 10 ×
                        ' SALB. Exento is half the Total up to that cap. For example, Total 1200
                        ' (Cap1 1200) with SALB 100 has a cap of 1000; the half is 600, so Exento
                        ' is 600 and Gravado is 600.
                        If .Item("17B").Cap1 < 2 Then
                            If (.Item("17B").Total / 2) > (SALB * 5) Then
                                .Item("17B").Exento = SALB * 5
                            Else
                                .Item("17B").Exento = .Item("17B").Total / 2
                            End If
                        Else
                            If (.Item("17B").Total / 2) > (SALB * 10) Then
                                .Item("17B").Exento = SALB * 10
                            Else
                                .Item("17B").Exento = .Item("17B").Total / 2
                            End If
                        End If
                        .Item("EX17").Total += .Item("17B").Exento
                        .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Total19 As Double = 0.0
            Dim Dias19 As Integer
            Dim ImporteTurnos As Double = 0.0
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("19").Capturado Then
                            ' Dias19 counts both Cap1 days and Cap2 turnos days, and sets the
                            ' Exento cap of SALB per day.
                            Dias19 = .Item("19").Cap1 + .Item("19").Cap2
                            If .Item("19").Cap2 <> 0 Then
                                ' Cap2 turnos are paid at SueldoDiario times the PrimaDominical
                                ' rate, whether or not the exclusions below apply.
                                ImporteTurnos = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            End If
                            'SI NO HAY TURNOS
                            If .Item("19").Cap1 <> 0 Then

                                ' The parameter lists are matched against the code wrapped in
                                ' commas, so they must be stored as ",A,B," for whole codes to
                                ' match. A match exits the method and leaves concept 19 untouched,
                                ' which also drops the turnos amount already computed.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function
                                ' A worker whose rest day is Sunday is excluded in the same way.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function
                                Total19 = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            End If
                            ' With Cap1 zero, Total is only the turnos amount.
                            .Item("19").Total = Total19 + ImporteTurnos
                            Dim SALB As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            ' Exento is capped at SALB × Dias19. For example, Cap1 2, SueldoDiario
                            ' 400 and PrimaDominical 0.25 give Total 200; with SALB 100 the cap is
                            ' 200, so all 200 is Exento and Gravado is 0.
                            If .Item("19").Total > (SALB * Dias19) Then
                                ' EX19 is assigned rather than accumulated, and PGR1 is not
                                ' updated for this concept.
                                .Item("EX19").Total = SALB * Dias19
                                .Item("19").Exento = (SALB * Dias19)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The inputs are used in priority order: Cap1 days times the daily salary,
                    ' then a Cap2 amount, then a Cap3 amount, and otherwise the DVAC.Total day
                    ' count times the salary. For example, Cap1 6 at 400 gives 2400. If none
                    ' applies, Total keeps its prior value.
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Only the day-count path records the days in DVAC.Cap1.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    End If
                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0#
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 days times the salary give Total, and Cap1 is copied into
                ' DVAC.Cap1, even when it is zero. When not captured, the DVAC.Total day count
                ' times the salary is used, the same source p_20 falls back on.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .item("DVAC").cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                End If
                .Item("PGR1").Total += .Item("20A").Total
                ' Exento is zero, so the whole Total is Gravado and all of it goes into PGR1.
                .Item("20A").Exento = 0#
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' "P" selects the proportional calculation and "A" the anniversary one.
                        ' Any other value leaves concept 21 and EXEN unchanged.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' SALB is 15 times the GetSalarioMinimo_ value. It serves as the Exento
                        ' ceiling for concept 21, which is tracked across the year through the
                        ' annual EX21 accumulation.
                        Dim SALB As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        ' When captured, the options are Cap1 days × salary × 0.25, a Cap2 amount,
                        ' or Cap3 as a percentage of the "20" plus "20A" totals. When not
                        ' captured, Total is 25% of those two totals; for example, 2400 plus 0
                        ' gives 600.
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            ElseIf .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0.0
                            End If
                        Else
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                        End If

                        'Calculo gravado/exento.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            Dim EX As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                            Dim SI As Double
                            If mPERIODO.IsAnioInicio Then
                                SI = SALB
                            ElseIf SALB.ToString = EX.AcumuladoAnual.ToString Then
                                SI = 0
                            Else
                                SI = SALB - EX.AcumuladoAnual
                            End If
                            If SI < 0 Then SI = 0.0
                            ' If the room exceeds Total, the whole Total is Exento. For example,
                            ' SALB 1500 with 1000 accumulated leaves SI 500; a Total of 600 then
                            ' takes the next branch, giving Exento 500 and Gravado 100, and PGR1
                            ' grows by 100.
                            If SI > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf SI > 0 Then
                                .Item("EX21").Total = SI
                                .Item("PGR1").Total += .Item("21").Total - SI
                                .Item("21").Exento = SI
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                ' With no room left, EX21 and Exento are set to 0.01 while Gravado
                                ' carries the full Total.
                                .Item("EX21").Total = 0.01
                                .Item("21").Exento = 0.01
                                .Item("21").Gravado = .Item("21").Total
                            End If
                        Else
                            ' Without annual data, each call caps Exento at SALB on its own.
                            If .Item("21").Total > SALB Then
                                .Item("EX21").Total = SALB
                                .Item("21").Exento = SALB
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                        ' EX21 is assigned in every branch above, so EXEN grows by this call's
                        ' Exento, including the 0.01 case.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim ANIVERSARIO As Boolean = False
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasVac As Integer
                        Dim PjePVac As Integer
                        ' SALB is the same 15-times ceiling used by the proportional method.
                        Dim SALB As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        Dim ANTIGUEDAD As Double
                        Dim FECHINGRESO As Date
                        ' A FechaIngreso left at the default date falls back to FechaAlta.
                        FECHINGRESO = IIf(mTRABAJADOR.FechaIngreso = New Date, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                        ' A 29 February hire date is moved to the 28th in non-leap periods so that
                        ' the anniversary string below forms a valid date.
                        If Not mPERIODO.IsBisiesto And FECHINGRESO.Day.ToString = "29" And FECHINGRESO.Month.ToString = "2" Then
                            FECHINGRESO = FECHINGRESO.AddDays(-1)
                        End If
                        ' FE is the anniversary in the period's year, built as day/month/year
                        ' text. The comparisons below convert it to a date implicitly, so the
                        ' current culture must read it in that order.
                        Dim FE As String = FECHINGRESO.Day.ToString & "/" & FECHINGRESO.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                        Dim P1 As Date
                        Dim P2 As Date
                        ' "PA" uses the period's own dates as the window and is always eligible.
                        ' "IM" and "FM" use the whole accumulation month and are eligible only in
                        ' the month's first or last period. Any other setting leaves ANIVERSARIO
                        ' False, so nothing is computed.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                            P1 = mPERIODO.FechaInicial
                            P2 = mPERIODO.FechaFinal
                            ANIVERSARIO = True
                        End If
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            P1 = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                            P2 = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                            If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then ANIVERSARIO = True
                            If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then ANIVERSARIO = True
                        End If
                        ' The worker's own vacation days and percentage are the defaults, and a
                        ' matching table row below replaces them.
                        DiasVac = mTRABAJADOR.f_vaca
                        PjePVac = mTRABAJADOR.f_pvaca
                        ' The prima is computed only when the hire date is before the window and
                        ' the anniversary falls inside it; otherwise Total for 21 is left as it
                        ' was.
                        If ANIVERSARIO And FECHINGRESO < P1 And (P1 <= FE And P2 >= FE) Then
                            Dim dbTurnos As Data.DataTable = dbTIPOSINTEGRACION
                            ' Seniority is the whole number of years from hire to two months
                            ' before the period start, plus 1. For example, a hire on 15/3/2018
                            ' with a period starting 1/3/2024 gives 2118 days, 5.80 years,
                            ' truncated to 5, so 6.
                            ANTIGUEDAD = DateDiff(DateInterval.Day, FECHINGRESO, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                            ANTIGUEDAD = Decimal.Truncate(ANTIGUEDAD)
                            ANTIGUEDAD = ANTIGUEDAD + 1
                            ' Quotes in the worker type are doubled for the filter syntax. The
                            ' first row whose CLAVE_FACTOR and antiguedad match supplies
                            ' dias_vacaciones and porcentaje_prima.
                            Dim DTRABAJADOR As Data.DataRow() = dbTurnos.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ANTIGUEDAD & "'")
                            If DTRABAJADOR.Length > 0 Then
                                DiasVac = DTRABAJADOR(0)("dias_vacaciones")
                                PjePVac = DTRABAJADOR(0)("porcentaje_prima")
                            End If
                            ' For example, 12 days at 400 with 25 percent gives 1200.
                            .Item("21").Total = DiasVac * mTRABAJADOR.SueldoDiario * (PjePVac / 100)
                            ' The remaining-room logic matches the proportional method, but no
                            ' branch here adds to PGR1.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Dim EX As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                Dim SI As Double
                                If mPERIODO.IsAnioInicio Then
                                    SI = SALB
                                ElseIf SALB.ToString.Trim = EX.AcumuladoAnual.ToString.Trim Then
                                    SI = 0
                                Else
                                    SI = SALB - EX.AcumuladoAnual
                                End If

                                If SI < 0 Then SI = 0.0
                                If SI > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf SI > 0 Then
                                    .Item("EX21").Total = SI
                                    .Item("21").Exento = SI
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf SI = 0 Then
                                    ' With no room left, a 0.01 Exento is recorded, and here
                                    ' Gravado is Total minus that 0.01.
                                    .Item("EX21").Total = 0.01
                                    .Item("21").Exento = 0.01
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else
                                If .Item("21").Total > SALB Then
                                    .Item("EX21").Total = SALB
                                    .Item("21").Exento = SALB
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        End If
                        ' This runs even when no anniversary applied, in which case EXEN receives
                        ' whatever EX21.Total already held.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With

            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("21A").Capturado Then
                            ' Cap1 days and a Cap2 percentage are used together, otherwise a Cap3
                            ' amount. For example, 10 days at 400 with 25 gives 1000. If captured
                            ' with neither set, or not captured, Total keeps its prior value.
                            If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                                .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                            ElseIf .Item("21A").Cap3 <> 0 Then
                                .Item("21A").Total = .Item("21A").Cap3
                            End If
                        End If
                        .Item("PGR1").Total += .Item("21A").Total
                        .Item("21A").Exento = 0#
                        .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
                    End With

                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Amounts are taken in order Cap1, Cap2, Cap3 without checking Capturado. If all
                ' are zero, Total keeps its prior value, and all of it is Gravado added to PGR1.
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0#
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Total23 As Double = 0.0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("23").Capturado Then
                        If .Item("23").Cap1 <> 0 Then
                            ' Cap1 is a daily rate applied to the DVIG plus DPEND days. For
                            ' example, 50 × (15 + 0) gives 750. If not captured, Total keeps its
                            ' prior value.
                            .Item("23").Total = .Item("23").Cap1 * (.Item("DVIG").Total + .Item("DPEND").Total)
                        ElseIf .Item("23").Cap2 <> 0 Then
                            .Item("23").Total = .Item("23").Cap2
                        ElseIf .Item("23").Cap3 <> 0 Then
                            .Item("23").Total = .Item("23").Cap3
                        Else
                            .Item("23").Total = 0.0
                        End If
                    End If
                    .Item("PGR1").Total += .Item("23").Total
                    ' Exento is zero, so the whole Total is Gravado and goes into PGR1.
                    .Item("23").Exento = 0#
                    .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function
End Class
