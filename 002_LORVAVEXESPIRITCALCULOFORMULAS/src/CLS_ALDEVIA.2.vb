' Computes the earnings concepts of one worker for one payroll period and writes the results into
' the shared concept collection. Most methods take a concept's captured values Cap1, Cap2 or Cap3
' (or a formula over SueldoDiario), store the amount in Total, and split it into Exento and
' Gravado. They then add the taxable share to the running PGR1 total and the exempt share to EXEN.
' Some methods read totals that others write, so call order matters: DVAC feeds p_20_VACACIONES_,
' and the proportional prima vacacional reads the Totals of concepts 20 and 20A. Any exception is
' only shown in a message box, so the caller keeps going.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 as Total; for example Cap1 0, Cap2 750, Cap3 900
    ''' gives 750. If all three are zero, Total keeps the value it already had, and that value is
    ''' still added to PGR1. The whole amount is taxable.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If
                ' PGR1 is added to, not assigned, so running this method twice for the same period
                ' counts concept 13 twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With

        Catch ex As Exception
            ' The exception is only displayed and not rethrown, so writes made before the failure,
            ' such as the PGR1 addition, stay in the collection.
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same Cap1/Cap2/Cap3 priority as concept 13 and adds into the same PGR1 total, with
    ''' no exempt part.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the single-choice concepts, Cap1 and Cap2 are used together: Cap1 is the taxable
    ''' amount and Cap2 the exempt one. For example, Cap1 1000 and Cap2 300 give Total 1300, PGR1
    ''' +1000 and EXEN +300. Cap3 is ignored.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dblImporteGravado As Double, dblImporteExento As Double
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    dblImporteGravado = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    dblImporteExento = .Item("14").Cap2
                End If
                .Item("14").Total = dblImporteGravado + dblImporteExento
                .Item("PGR1").Total = .Item("PGR1").Total + dblImporteGravado
                ' The exempt share goes to EXEN directly; there is no separate EX concept for 14.
                .Item("EXEN").Total = .Item("EXEN").Total + dblImporteExento
                .Item("14").Exento = dblImporteExento
                .Item("14").Gravado = dblImporteGravado
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Doubles the worker's daily pay for each captured shift.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        ' For example, 3 shifts at SueldoDiario 400 give 3 × 800 = 2400.
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' When not captured, Cap1 is still used as the shift count; a zero count gives
                    ' a Total of 0.
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium: days × SueldoDiario × gPARAMS02.PrimaDominical. The exempt part is limited
    ''' to the GetSalarioMinimo_ value times the same day count, and the amount above that limit is
    ''' taxable.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dblSalarioMinimoVecesDiasFaltas As Double
        Try
            With mCONCEPTOS
                ' If the concept is only flagged as captured and both Cap1 and Cap2 are zero,
                ' neither inner branch runs. Total and EX19 then keep their earlier values.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    ' Cap2 takes priority over Cap1 and bypasses the worker-type, department and
                    ' position exclusions that the Cap1 path applies.
                    If .Item("19").Cap2 <> 0 Then
                        ' For example, Cap2 2, SueldoDiario 500 and PrimaDominical 0.25 give a
                        ' Total of 250. With a GetSalarioMinimo_ value of 200 the limit is 400, so
                        ' all 250 is exempt.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        dblSalarioMinimoVecesDiasFaltas = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The comparison is strict; a Total equal to the limit takes the else
                        ' branch and comes out fully exempt, which gives the same split.
                        If .Item("19").Total > dblSalarioMinimoVecesDiasFaltas * .Item("19").Cap2 Then
                            .Item("EX19").Total = dblSalarioMinimoVecesDiasFaltas * .Item("19").Cap2
                            ' Only the excess over the limit reaches PGR1; a Total of 1000 against
                            ' a limit of 400 adds 600.
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - dblSalarioMinimoVecesDiasFaltas * .Item("19").Cap2)
                            .Item("19").Exento = dblSalarioMinimoVecesDiasFaltas * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' Each exclusion matches the trimmed code only as a whole entry of the
                        ' parameter list. Leaving here also skips adding EX19 to EXEN.
                        If mTRABAJADOR.TipoTrabajador.Trim() <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim() & ",") <> 0 Then
                            Exit Function
                        End If
                        ' The blank-code guard keeps an empty worker code from matching an empty
                        ' entry such as ",," in the list.
                        If mTRABAJADOR.ClaveDepartamento.Trim() <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim() & ",") <> 0 Then
                            Exit Function
                        End If
                        If mTRABAJADOR.ClavePuesto.Trim() <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim() & ",") <> 0 Then
                            Exit Function
                        End If

                        ' Same formula and exemption limit as the Cap2 path, with Cap1 as the day
                        ' count.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        dblSalarioMinimoVecesDiasFaltas = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If .Item("19").Total > dblSalarioMinimoVecesDiasFaltas * .Item("19").Cap1 Then
                            .Item("EX19").Total = dblSalarioMinimoVecesDiasFaltas * .Item("19").Cap1
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - dblSalarioMinimoVecesDiasFaltas * .Item("19").Cap1)
                            .Item("19").Exento = dblSalarioMinimoVecesDiasFaltas * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    End If
                End If
                ' EX19 is added to EXEN even when no branch above set it, so any earlier EX19
                ' Total is counted here.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX19").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices vacation days at SueldoDiario and, from the DVAC day count, adds the extra rest-day
    ''' share to concept 02 and SEPD.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("20").Cap1 <> 0 Then
                    .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                    ' Only the Cap1 path writes DVAC. Cap2 and Cap3 are priced, but they leave
                    ' DVAC as it was, so the extra-day step below uses whatever DVAC already
                    ' holds.
                    .Item("DVAC").Total = .Item("20").Cap1
                ElseIf .Item("20").Cap2 <> 0 Then
                    .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("20").Cap3 <> 0 Then
                    .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                ' With no captured value, the vacation days already held in DVAC are priced
                ' instead.
                ElseIf .Item("DVAC").Total > 0 Then
                    .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                End If
                ' Every 6 vacation days add one day to concept 02 and to SEPD; for example, 12
                ' days add 2. Only these added days are priced into concept 02's Total.
                If .Item("DVAC").Total > 0 Then
                    ' The division is not rounded: 9 days add 1.5 to Cap1, 1.5 × SueldoDiario to
                    ' Total and 1.5 to SEPD.
                    .Item("02").Cap1 = .Item("02").Cap1 + (.Item("DVAC").Total / 6)
                    .Item("02").Total = .Item("02").Total + (mTRABAJADOR.SueldoDiario * (.Item("DVAC").Total / 6))
                    .Item("SEPD").Total = .Item("SEPD").Total + (.Item("DVAC").Total / 6)
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured entries give either a day count (Cap1) or a fixed amount (Cap2). Otherwise the
    ''' method prices the vacation days earned from the last anniversary up to FechaBaja.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dblMontoVacaciones As Double
        Dim intdiasVacacionesProporcion As Integer
        Dim dblVacacionesDiasDerecho As Double, dblPorcentajePrima As Double
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado Then

                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else
                        .Item("20A").Total = 0
                    End If

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                Else
                    Dim dtAniversario As Date
                    ' If FechaBaja falls before the anniversary that fnUltimoAniversario returns,
                    ' the method steps back one year so the count starts at the anniversary before
                    ' the termination.
                    dtAniversario = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                    If mTRABAJADOR.FechaBaja < dtAniversario Then
                        dtAniversario = DateAdd(DateInterval.Year, -1, dtAniversario)
                    End If
                    ' The count includes both ends, so a termination on the anniversary day itself
                    ' counts as 1 day.
                    intdiasVacacionesProporcion = DateDiff(DateInterval.Day, dtAniversario, mTRABAJADOR.FechaBaja) + 1
                    dblVacacionesDiasDerecho = mTRABAJADOR.PrestacionVacaciones / 365
                    ' Yearly entitlement is spread over 365 days; for example,
                    ' PrestacionVacaciones 12 and 73 days give 12 / 365 × 73 = 2.4 days.
                    dblMontoVacaciones = dblVacacionesDiasDerecho * intdiasVacacionesProporcion
                    dblPorcentajePrima = (dblMontoVacaciones * mTRABAJADOR.SueldoDiario + .Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 is overwritten with the computed fractional day count, so later readers
                    ' see the derived days and not the captured value.
                    .Item("20A").Cap1 = dblMontoVacaciones
                    ' Continuing the example, 2.4 days at SueldoDiario 500 give a Total of 1200,
                    ' all taxable.
                    .Item("20A").Total = dblMontoVacaciones * mTRABAJADOR.SueldoDiario
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Picks the calculation from gPARAMS02.TipoPrimaVacacional: "P" for proportional, "A" for
    ''' anniversary. Any other value runs neither, so concept 21, EX21 and EXEN are left untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the vacation premium and splits it against an exempt limit of 15 times the
    ''' GetSalarioMinimo_ value, reduced by what EX21 has already used this year when yearly totals
    ''' are supplied.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim dblSalarioMinimoVecesDiasFaltas As Double, dblTotalLiquidaciones As Double

        Try
            With mCONCEPTOS

                ' For example, a GetSalarioMinimo_ value of 200 gives a limit of 3000.
                dblSalarioMinimoVecesDiasFaltas = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Cap1 is a day count paid at a fixed 25 percent of SueldoDiario; Cap2 is
                        ' a fixed amount.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (25 / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage of the vacation totals; for example, totals of 5000
                        ' and 1000 with Cap3 30 give 1800.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' The default is 25 percent of the Totals of concepts 20 and 20A, so those
                    ' must already be calculated for this period.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (25 / 100)
                End If
                If Not mCONCEPTOSANUALES Is Nothing Then
                    With mCONCEPTOSANUALES.Item("EX21")
                        ' At the start of the year the full limit applies. Later, the exempt
                        ' amount already accumulated in EX21 is deducted; for example, 3000 − 2500
                        ' leaves 500.
                        If mPERIODO.IsAnioInicio Then
                            dblTotalLiquidaciones = dblSalarioMinimoVecesDiasFaltas
                        Else
                            dblTotalLiquidaciones = dblSalarioMinimoVecesDiasFaltas - .AcumuladoAnual
                        End If
                    End With
                    ' Clamped at zero so that an exhausted yearly limit never turns into a
                    ' negative exemption.
                    If dblTotalLiquidaciones < 0 Then dblTotalLiquidaciones = 0

                    ' With 500 left and a Total of 1200, the exempt part is 500 and 700 goes to
                    ' PGR1. A Total under the remaining amount is fully exempt.
                    If dblTotalLiquidaciones > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = dblTotalLiquidaciones
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - dblTotalLiquidaciones)
                        .Item("21").Exento = dblTotalLiquidaciones
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else
                    ' Without yearly totals the whole limit applies to this period alone. A Total
                    ' of zero or less takes the else branch and is recorded as fully exempt.
                    If dblSalarioMinimoVecesDiasFaltas < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = dblSalarioMinimoVecesDiasFaltas
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - dblSalarioMinimoVecesDiasFaltas)
                        .Item("21").Exento = dblSalarioMinimoVecesDiasFaltas
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EX21 is set in every path above, so EXEN receives this period's exempt premium.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the vacation premium only in the period that contains the worker's hiring anniversary.
    ''' Days and percentage come from the integration table for the worker type and years of
    ''' service, and the same yearly exempt limit as the proportional method applies.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim dblAnios As Double, dblTotalLiquidaciones As Double
        Dim dtFechaIngreso As Date
        Dim dblSalarioMinimoVecesDiasFaltas As Double
        Dim intDiasVacaciones As Integer = 0, intPorcentajePrima As Integer = 0

        Try
            With mCONCEPTOS
                dblSalarioMinimoVecesDiasFaltas = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' An unset FechaIngreso, which compares equal to the default Date, falls back to
                ' FechaAlta.
                dtFechaIngreso = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                ' The anniversary is taken in the year of the period start. If that date is
                ' already past, the year of the period end is used, which covers periods that
                ' cross the new year.
                Dim dtAniversario As Date = dtFechaIngreso.Date.AddYears(mPERIODO.FechaInicial.Year - dtFechaIngreso.Year)
                If dtAniversario < mPERIODO.FechaInicial Then dtAniversario = dtFechaIngreso.Date.AddYears(mPERIODO.FechaFinal.Year - dtFechaIngreso.Year)
                ' Requires hiring before the period and the anniversary inside the period, both
                ' ends included. Otherwise Total is left unchanged.
                If dtFechaIngreso < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= dtAniversario And mPERIODO.FechaFinal >= dtAniversario Then

                    ' Service is measured up to two months before the period start, truncated to
                    ' whole years, then increased by one. For example, 1400 days gives 3.83,
                    ' truncated to 3, then 4.
                    dblAnios = DateDiff(DateInterval.Day, dtFechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    dblAnios = Decimal.Truncate(dblAnios)
                    dblAnios += 1
                    Dim rw() As DataRow
                    ' Quotes in the worker type are doubled so the DataTable.Select filter stays
                    ' well formed. If no row matches, days and percentage stay 0 and the premium
                    ' is 0.
                    rw = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & dblAnios & "'")
                    If rw.Length > 0 Then
                        intDiasVacaciones = rw(0).Item("dias_vacaciones")
                        intPorcentajePrima = rw(0).Item("porcentaje_prima")
                    End If
                    ' For example, 12 days at SueldoDiario 500 and 25 percent give 1500.
                    .Item("21").Total = intDiasVacaciones * mTRABAJADOR.SueldoDiario * (intPorcentajePrima / 100)
                    ' Same yearly-limit split as the proportional method: the remaining allowance
                    ' is clamped at zero and any excess goes to PGR1.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        With mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio Then
                                dblTotalLiquidaciones = dblSalarioMinimoVecesDiasFaltas
                            Else
                                dblTotalLiquidaciones = dblSalarioMinimoVecesDiasFaltas - .AcumuladoAnual
                            End If
                        End With

                        If dblTotalLiquidaciones < 0 Then dblTotalLiquidaciones = 0

                        If dblTotalLiquidaciones > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = dblTotalLiquidaciones
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - dblTotalLiquidaciones)
                            .Item("21").Exento = dblTotalLiquidaciones
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    Else
                        If dblSalarioMinimoVecesDiasFaltas < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = dblSalarioMinimoVecesDiasFaltas
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - dblSalarioMinimoVecesDiasFaltas)
                            .Item("21").Exento = dblSalarioMinimoVecesDiasFaltas
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' Runs even when the anniversary is not in this period, so any EX21 Total set
                ' earlier is added to EXEN.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, uses days × SueldoDiario × Cap2 percent if Cap1 and Cap2 are both nonzero, or
    ''' the fixed amount Cap3 otherwise. For example, 10 days at 400 and Cap2 25 give 1000. The full
    ''' Total is taxable and added to PGR1 even when not captured.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured entry sets Total from Cap1. Otherwise the bonus comes from the worker's row in
    ''' gdtDATOsEXTRAS, with a DBNull or missing row giving 0.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Capturado Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    Dim rwDupla() As DataRow, dblImporte As Double
                    dblImporte = 0
                    ' Quotes in the worker key are doubled so the filter string stays valid.
                    rwDupla = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "'")
                    If rwDupla.Length > 0 Then
                        dblImporte = IIf(Not IsDBNull(rwDupla(0).Item("bono_productividad")), rwDupla(0).Item("bono_productividad"), 0)
                    End If
                    ' The looked-up bonus is applied only in periods whose Categoria starts with
                    ' "Q": in sequence 2 for three listed worker keys and in sequence 1 for one.
                    ' In every other case Total keeps its earlier value.
                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        If mPERIODO.SecuenciaActual = 2 Then
                            If mTRABAJADOR.Clave.Trim() = "000006" Or mTRABAJADOR.Clave.Trim() = "000199" Or mTRABAJADOR.Clave.Trim() = "000307" Then
                                .Item("22").Total = dblImporte
                            End If
                        End If
                        If mPERIODO.SecuenciaActual = 1 Then
                            If mTRABAJADOR.Clave.Trim() = "000302" Then
                                .Item("22").Total = dblImporte
                            End If
                        End If
                    End If

                End If
                ' The whole bonus is recorded as taxable.
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
End Class
