' Computes a set of pay concepts for one worker and period by reading and writing entries of the
' mCONCEPTOS collection, looked up by code. Each entry carries a captured flag and value
' (Capturado, Cap1), an amount (Total) and its exempt and taxed split (Exento, Gravado), and a
' captured value generally takes precedence over the computed one. Several methods add to shared
' accumulator entries (PGR1, PGR2, EXEN) with +=, so calling a method twice on the same collection
' counts its contribution twice, and 08A reads the total of concept 31, which therefore has to be
' set before it runs. The overtime method groups time-extra rows by week and spends one exemption
' cap per week across double-time, holiday, rest-day and fixed overtime in that fixed order, using
' private helpers that return amount arrays. Every method catches its own exceptions and reports
' them in a message box instead of propagating them.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.AFECTACION
Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

#Region "DIAS PENDIENTES"

    ''' <summary>
    ''' 05 DIAS PENDIENTES
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try

            With mCONCEPTOS
                ' Both totals are zeroed first, so when no branch below applies (captured with a
                ' Cap1 of 0, an operation other than "N", or dates outside the previous period)
                ' the concept ends at zero.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' Precedence: captured DPEND days win over a captured 05, which wins over the
                ' automatic count. Captured days are multiplied by the daily wage; e.g. 3 days at
                ' a SueldoDiario of 250 give a 05 total of 750, with 3 copied into the Cap1 of 05.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                    'Se captura cuando le gana a INFONAVIT
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        ' A captured 05 is taken as an amount, not as days, so Cap1 goes straight
                        ' to Total without multiplying by the wage, and DPEND stays at zero.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    ' The automatic count only runs when the trimmed operation is "N"; a Nothing
                    ' operation raises an exception here, which the handler reports.
                    If Operacion.Trim = "N" Then


                        ' Applies only when the worker had no perceptions in the previous period
                        ' and the last movement is "A" or "R"; if the movement is "A" or "R" but
                        ' dated outside the previous period, nothing is computed and the hire-date
                        ' branch is not tried either.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And _
                            (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                                mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                                ' DateDiff by day of year counts whole days from the movement to
                                ' the start of the current period; a movement on the 10th with a
                                ' period starting on the 16th gives 6 pending days, paid at 6
                                ' times the daily wage.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A movement dated after the period start would give a negative
                                ' count, which is clamped to zero.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' With no previous perceptions and a blank last movement, the hire
                            ' date is used the same way, provided it falls inside the previous
                            ' period.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                                mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                            End If
                        End If

                    End If

                End If

                ' Pending days are fully taxed: exempt is forced to zero on every path, so Gravado
                ' equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "INFONAVIT"
    ''' <summary>
    ''' INFONAVIT REMBOLSO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' When not captured, the Total already on the entry is kept as it is.
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
                ' The reimbursement is wholly exempt: Exento takes the full Total and Gravado is
                ' zero.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

#End Region

#Region "COMPENSACION ISR"
    ''' <summary>
    ''' 07 COMPENSACION RET
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' A captured value replaces Total; otherwise the existing Total is kept. The
                ' amount is added to the PGR1 accumulator and is entirely taxed.
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 08 COMPENSACION EXT
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1
                ' As with 07, the amount is added to PGR1, so running this once more on the same
                ' collection adds it again; it is fully taxed.
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 08A COMPENSACION CCT
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <remarks></remarks>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim UmaMontoDiario As Double
                Dim Montobase As Double
                ' Total starts at zero so that, when nothing is captured and concept 31 is zero,
                ' nothing is paid.
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The daily reference is the UMA when the entry's AplicaUma is exactly "SI"
                    ' and SalarioMinimoDf otherwise; the base is sixteen times that reference.
                    UmaMontoDiario = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Montobase = UmaMontoDiario * 16

                    ' Concept 31 must be computed first: with 31 at 1200 the payment is 400, with
                    ' 31 above the base it is 0, and with 31 at 0 nothing is paid.
                    If .Item("31").Total <> 0 Then .Item("08A").Total = Montobase - .Item("31").Total
                    If .Item("08A").Total < 0 Then .Item("08A").Total = 0
                End If
                ' The result, captured or computed, is added to PGR2 rather than PGR1, and it is
                ' fully taxed.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

#End Region

#Region "HORAS EXTRAS "

    ''' <summary>
    ''' HORAS EXTRAS
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mCONCEPTOSHrs"></param>
    ''' <remarks></remarks>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' Without time-extra rows the method returns Nothing and leaves every concept untouched,
        ' including the totals reset below.
        If mCONCEPTOSHrs Is Nothing Then Return Nothing
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' Only these three totals are zeroed; Cap1 and Exento of 10, and all
                        ' values of 17, 18, 10C, EX17 and EX18, are only added to below, so
                        ' whatever they hold on entry is carried into the result.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim oCOLECHrs As CLS_TIEMPoEXTRA
                        Dim lNuevaColeccion As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim lAcumMontoGrav As Double = 0
                        Dim MontoExentoHrs As Double
                        Dim MontoExentoHrsRP As Double
                        Dim AcumEx10 As Double = 0
                        Dim lAcumExentosHr10 As Integer = 0
                        Dim lSemanaAnterior As Integer = 0

                        ' First pass: merges the rows into one accumulator per week, summing every
                        ' hour and day field.
                        For Each oHrs As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            lAcumExentosHr10 += 1

                            ' A new accumulator starts whenever the week differs from the previous
                            ' row's, so rows of one week must arrive consecutively; a week that
                            ' reappears after another week starts a fresh accumulator.
                            If oHrs.Semana <> lSemanaAnterior Then
                                oCOLECHrs = New CLS_TIEMPoEXTRA
                                oCOLECHrs.ClaveConcepto = oHrs.Semana.ToString
                            Else
                                ' For a repeated week, the accumulator already stored under the
                                ' week number as text is fetched and keeps summing.
                                oCOLECHrs = lNuevaColeccion.Item(oHrs.Semana.ToString)
                            End If

                            oCOLECHrs.DescansoActuales += oHrs.DescansoActuales
                            oCOLECHrs.DescansoAnteriores += oHrs.DescansoAnteriores
                            oCOLECHrs.DescansoTotal += oHrs.DescansoTotal
                            oCOLECHrs.FestivoActual += oHrs.FestivoActual
                            oCOLECHrs.FestivoAnteriores += oHrs.FestivoAnteriores
                            oCOLECHrs.FestivoTotal += oHrs.FestivoTotal
                            oCOLECHrs.HorasExtraActuales += oHrs.HorasExtraActuales
                            oCOLECHrs.HorasExtraAnteriores += oHrs.HorasExtraAnteriores
                            oCOLECHrs.HorasExtraTotales += oHrs.HorasExtraTotales
                            oCOLECHrs.HorasExtra_fijas += oHrs.HorasExtra_fijas
                            oCOLECHrs.ClavePeriodo = oHrs.ClavePeriodo
                            oCOLECHrs.Semana = oHrs.Semana
                            lNuevaColeccion.Add(oCOLECHrs)
                            lSemanaAnterior = oHrs.Semana

                        Next

                        ''''''''''''''''''''''''''''''''''''''''''''''
                        lSemanaAnterior = 0
                        ' Daily reference for the exemption cap: the UMA when concept 10 is marked
                        ' Exento_UMA, otherwise SalarioMinimoDf.
                        Dim lMontoUMA_hrdobles As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim lNumDiasHrDbl As Integer
                        Dim lHrsdblsuma As Double
                        Dim MontoExentoHRDBLS As Double
                        For Each oHrs As CLS_TIEMPoEXTRA In lNuevaColeccion
                            lNumDiasHrDbl = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ' The cap is recomputed at the start of every group, so each week gets
                            ' a fresh allowance of 10 daily references for a category beginning
                            ' with "Q" and 5 otherwise; with a reference of 100, a weekly category
                            ' gets a cap of 500.
                            lHrsdblsuma = lMontoUMA_hrdobles * lNumDiasHrDbl
                            If oHrs.Semana <> lSemanaAnterior Then
                                ' The accumulated exempt amount passed to the helpers as AcumEx
                                ' restarts when the week changes.
                                lAcumMontoGrav = 0
                            End If

                            Dim lExentosHr As Double = lAcumExentosHr10
                            Dim lExentosHr10 As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            ' Actual overtime hours are split at 18 for "Q" categories and 9
                            ' otherwise: hours up to the limit are double and the excess is
                            ' triple, so 12 hours with a limit of 9 give 9 double and 3 triple.
                            ' Both fields are added to, so values already on the grouped record
                            ' are kept.
                            oHrs.HorasExtraDobles += IIf(oHrs.HorasExtraActuales >= lExentosHr10, lExentosHr10, oHrs.HorasExtraActuales)
                            oHrs.HorasExtraTriples += IIf(oHrs.HorasExtraActuales >= lExentosHr10, oHrs.HorasExtraActuales - lExentosHr10, 0)
                            If oCOLECHrs.IsSemanaTrunca = False Then
                                'Sueldo Diario
                                Dim ArrayResult() As Double

                                'Variables de Verificación que suman la cantidad del día
                                '---OBTENER EL MONTO FINAL DE LAS HORAS EXTRAS DOBLES

                                ArrayResult = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, oHrs.HorasExtraDobles, 0, lExentosHr, lAcumMontoGrav, _
                                                                         .Item("10").Exento_UMA)
                                ' Hours go to Cap1 and the pay to Total, and slot 3 of the helper
                                ' result (exempt counted toward the weekly limit) feeds the
                                ' accumulator passed to the later helpers.
                                .Item("10").Cap1 += oHrs.HorasExtraDobles
                                .Item("10").Total += ArrayResult(0)
                                lAcumMontoGrav += ArrayResult(3)
                                Dim lMontoExHrDoblesSuma As Double
                                lMontoExHrDoblesSuma = ArrayResult(1)
                                'VALIDAR LOS MONTOS EXENTOS +Sumandolos a la UMA
                                If lMontoExHrDoblesSuma >= lHrsdblsuma Then
                                    .Item("EX10").Total += lHrsdblsuma
                                    .Item("10").Exento += lHrsdblsuma
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    lHrsdblsuma = 0
                                Else
                                    'Exento semanal 1/2 UMA
                                    .Item("EX10").Total += ArrayResult(1)
                                    ' Otherwise the helper's exempt amount is booked, its taxed
                                    ' part goes to PGR1, and the cap shrinks; with a cap of 500
                                    ' and an exempt amount of 300, 200 remains for the holiday.
                                    .Item("PGR1").Total += ArrayResult(2)

                                    .Item("10").Exento += ArrayResult(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    lHrsdblsuma -= ArrayResult(1)
                                    'VALIDA QUE EL SALDO NO PERMANEZCA NEGATIVO
                                    lHrsdblsuma = IIf(lHrsdblsuma <= 0, 0, lHrsdblsuma)
                                End If

                                '---OBTENER EL MONTO FINAL DE LAS HORAS EXTRAS TRIPLES 100%
                                ArrayResult = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, oHrs.HorasExtraTriples)
                                ' Triple time is never exempt: the whole amount goes to Total and
                                ' PGR1, and Exento of 11 is set to zero on every group, so Gravado
                                ' equals the accumulated Total.
                                .Item("11").Cap1 += oHrs.HorasExtraTriples
                                .Item("11").Total += ArrayResult(0)
                                .Item("PGR1").Total += ArrayResult(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                                ArrayResult = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, oHrs.FestivoActual, 0, lExentosHr, lAcumMontoGrav, _
                                                           .Item("17").Exento_UMA)
                                .Item("17").Cap1 += oHrs.FestivoActual
                                .Item("17").Total += ArrayResult(0)
                                lAcumMontoGrav += ArrayResult(3)
                                ' In the test below, And binds tighter than Or. The first branch
                                ' therefore runs when the holiday exempt reaches the remaining
                                ' cap, or when cap remains and the holiday has both a nonzero
                                ' total and positive days.
                                lMontoExHrDoblesSuma = ArrayResult(1)
                                'VALIDAR LOS MONTOS EXENTOS +Sumandolos a la UMA
                                If ArrayResult(1) >= lHrsdblsuma Or lHrsdblsuma > 0 And .Item("17").Total <> 0 And oHrs.FestivoActual > 0 Then
                                    ' With cap left, the holiday exempt amount is booked up to
                                    ' the remaining cap, and the cap is then used up.
                                    If lHrsdblsuma > 0 Then
                                        ' Books the smaller of the exempt amount and the remaining
                                        ' cap, then zeroes the cap even if less was booked: a cap
                                        ' of 200 with a holiday exempt of 50 books 50 and leaves 0
                                        ' for the rest day and fixed overtime.
                                        Dim ExentonuevoF As Double = Math.Min(ArrayResult(1), lHrsdblsuma)
                                        .Item("EX17").Total += ExentonuevoF
                                        .Item("17").Exento += ExentonuevoF
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        lHrsdblsuma = 0
                                    Else
                                        ' With no cap left, nothing is exempted; adding zero
                                        ' leaves Exento as it was, and only Gravado is recomputed
                                        ' while the cap stays at zero.
                                        If .Item("17").Total <> 0 And lMontoExHrDoblesSuma > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            lHrsdblsuma = 0
                                        End If
                                    End If
                                Else
                                    ' Reached when the exempt amount is below the cap but the
                                    ' holiday has no days or no total; any nonzero exempt amount
                                    ' is then booked whole and subtracted from the cap, floored at
                                    ' zero.
                                    If lMontoExHrDoblesSuma <> 0 Then
                                        .Item("EX17").Total += lMontoExHrDoblesSuma
                                        .Item("17").Exento += lMontoExHrDoblesSuma
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        lHrsdblsuma -= lMontoExHrDoblesSuma
                                        lHrsdblsuma = IIf(lHrsdblsuma <= 0, 0, lHrsdblsuma)
                                    Else

                                        If .Item("17").Total <> 0 And lMontoExHrDoblesSuma > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            lHrsdblsuma = 0
                                        End If
                                    End If

                                End If

                                ArrayResult = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, oHrs.DescansoActuales, 0, lExentosHr, lAcumMontoGrav, _
                                                            .Item("18").Exento_UMA)
                                .Item("18").Cap1 += oHrs.DescansoActuales
                                .Item("18").Total += ArrayResult(0)
                                ' The rest-day test below uses slot 3 of the SUB_DESCANSO_ result;
                                ' when it reaches a positive remaining cap, the whole remainder is
                                ' booked as exempt and the cap is used up.
                                lAcumMontoGrav += ArrayResult(3)
                                'VALIDAR LOS MONTOS EXENTOS +Sumandolos a la UMA
                                If ArrayResult(3) >= lHrsdblsuma And lHrsdblsuma > 0 Then
                                    .Item("EX18").Total += lHrsdblsuma
                                    .Item("18").Exento += lHrsdblsuma
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    lHrsdblsuma = 0
                                Else

                                    ' When slot 3 is positive but below the cap, slot 1 is booked
                                    ' as exempt and subtracted from the cap.
                                    If ArrayResult(3) > 0 And lHrsdblsuma > 0 And ArrayResult(3) < lHrsdblsuma Then
                                        .Item("EX18").Total += ArrayResult(1)
                                        .Item("18").Exento += ArrayResult(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        lHrsdblsuma -= ArrayResult(1)
                                        'VALIDA QUE EL SALDO NO PERMANEZCA NEGATIVO
                                        lHrsdblsuma = IIf(lHrsdblsuma <= 0, 0, lHrsdblsuma)

                                    Else
                                        ' In any other case with a nonzero total, such as no cap
                                        ' left, nothing is exempted and the cap is zeroed.
                                        If .Item("18").Total <> 0 And ArrayResult(3) >= 0 Then
                                            .Item("EX18").Total += 0
                                            .Item("18").Exento += 0
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            lHrsdblsuma = 0
                                        End If

                                    End If
                                End If

                                ''''''''''''''''''''''''''''''''''''''''''''
                                'EXTRAS FIJAS
                                ArrayResult = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, oHrs.HorasExtra_fijas, 0, lExentosHr, lAcumMontoGrav, _
                                                               .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += oHrs.HorasExtra_fijas
                                .Item("10C").Total += ArrayResult(0)
                                ' For fixed overtime, slot 1 (the exempt amount) is what feeds the
                                ' accumulator.
                                lAcumMontoGrav += ArrayResult(1)
                                '..EXENTOS SEMANALES 1/2 UMA
                                If ArrayResult(1) >= lHrsdblsuma And lHrsdblsuma > 0 Then
                                    ' Exemption for fixed overtime is reported under EX10 together
                                    ' with double time, while the split itself is kept on 10C. A
                                    ' slot 1 at or above a positive cap books the remaining cap.
                                    .Item("EX10").Total += lHrsdblsuma
                                    .Item("10C").Exento += lHrsdblsuma
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    lHrsdblsuma = 0
                                Else

                                    ' An exempt amount that is positive but below the cap is
                                    ' booked whole and subtracted, floored at zero.
                                    If ArrayResult(1) > 0 And lHrsdblsuma > 0 And ArrayResult(1) < lHrsdblsuma Then
                                        .Item("EX10").Total += ArrayResult(1)
                                        .Item("10C").Exento += ArrayResult(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        lHrsdblsuma -= ArrayResult(1)
                                        'VALIDA QUE EL SALDO NO PERMANEZCA NEGATIVO
                                        lHrsdblsuma = IIf(lHrsdblsuma <= 0, 0, lHrsdblsuma)

                                    Else
                                        If .Item("10C").Total <> 0 And ArrayResult(1) >= 0 Then
                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            lHrsdblsuma = 0
                                        End If
                                    End If
                                End If

                                ' Recording the processed week lets a following group of the same
                                ' week keep the accumulated exempt amount instead of restarting
                                ' it.
                                lSemanaAnterior = oHrs.Semana
                            End If

                        Next

                        ' The exempt totals of 10 and 10C (via EX10), 17 and 18 are added to the
                        ' overall EXEN; EX17 and EX18 are not reset in this method, so their
                        ' values on entry are included too.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            End With

        Catch ex As Exception
            ' Concepts updated before the failure keep their new values, and the method returns
            ' Nothing.
            System.Windows.Forms.MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

#Region "SubReglas"


    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        'SUB_HORAS_EXTRAS_TRIPLES_
        Dim Res() As Double = {0, 0, 0, 0}
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' Triple pay is an eighth of the daily wage times 3 per hour, so a wage of 400
                    ' and 2 hours give 300. The whole amount is taxed (slot 2) and the exempt slot
                    ' 1 stays at zero; zero or negative hours return all zeros.
                    Res(0) = (.SueldoDiario / 8) * 3 * Horas
                    Res(2) = Res(0)
                    Res(2) = Res(0)
                End If
            End With
            Return Res
        Catch ex As Exception
            ' On failure the message is shown and Nothing is returned, so the caller's indexing of
            ' the result fails into the caller's own handler.
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' HORAS EXTRAS DOBLES
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="Horas"></param>
    ''' <param name="MontoAnterior"></param>
    ''' <param name="nExentos"></param>
    ''' <param name="ExentoUMA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, _
                                       ByVal MontoAnterior As Double, ByVal nExentos As Integer, _
                                       ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        ' Result slots: 0 is the total pay, 1 the exempt part, 2 the taxed part, and 3 the exempt
        ' amount counted toward the weekly limit; slot 4 is not assigned. All slots stay zero when
        ' hours are not positive.
        Dim Res() As Double = {0, 0, 0, 0, 0}

        Dim lExentoAcumulado As Double

        Dim lExentoHorasDobles_1 As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        lExentoHorasDobles_1 = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim lExentoHorasDobles As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        ' The limit is the daily reference times 10 for "Q" categories and times 5
                        ' otherwise.
                        lExentoAcumulado = lExentoHorasDobles_1 * lExentoHorasDobles


                        ' Double pay is an eighth of the daily wage times 2 per hour, so a wage of
                        ' 400 and 4 hours give 400.
                        Res(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas

                        'Horas diday IMSS>SMGDF
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ' When the daily wage is at or below SalarioMinimoDf, the whole amount
                            ' is exempt and nothing is taxed.
                            Res(1) = Res(0)
                            Res(3) = Res(0)

                            'Horas diday IMSS en 1/2 derecho SMGDF
                        Else
                            ' Otherwise half is exempt, capped at the limit. With 400 of pay and a
                            ' limit of 500, 200 is exempt and 200 taxed; with 1200 of pay, 500 is
                            ' exempt and 700 taxed.
                            If Res(0) / 2 <= lExentoAcumulado Then
                                Res(1) = Res(0) / 2
                                Res(2) = Res(0) / 2
                                Res(3) = Res(0) / 2
                                'Horas diday IMSS en 1/2 superior SMGDF
                            Else
                                Res(1) = lExentoAcumulado
                                Res(2) = Res(0) - lExentoAcumulado
                                Res(3) = lExentoAcumulado
                            End If
                        End If

                        ' Validacion differenciada -20 hr exentas semanalmente
                        If AcumEx + Res(3) > lExentoAcumulado Then
                            ' If the amount already accumulated plus this exempt amount would pass
                            ' the limit, the exempt amount is cut to what remains, never below
                            ' zero, and slot 3 reports the limit itself. With 400 accumulated, 200
                            ' new and a limit of 500, the exempt amount becomes 100.
                            Res(1) = lExentoAcumulado - AcumEx
                            If Res(1) < 0 Then Res(1) = 0
                            Res(3) = lExentoAcumulado
                        Else
                            ' Below the limit, slot 3 returns the new running total rather than
                            ' only this call's exempt amount.
                            Res(3) = AcumEx + Res(3)
                        End If

                    End If
                End With
            End With
            Return Res
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, _
                                       ByVal MontoAnterior As Double, ByVal nExentos As Integer, _
                                       ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Res() As Double = {0, 0, 0, 0, 0}

        Dim lExentoAcumulado As Double
        Dim lExentoHorasDobles_1 As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        lExentoHorasDobles_1 = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Unlike double time, the limit here is always five daily references,
                        ' whatever the period category, and no accumulated amount is checked.
                        lExentoAcumulado = lExentoHorasDobles_1 * 5


                        ' Fixed overtime pay uses a seventh of the daily wage times 2 per hour, so
                        ' a wage of 350 and 2 hours give 200.
                        Res(0) = (mTRABAJADOR.SueldoDiario / 7) * 2 * Horas

                        'Horas diday IMSS>SMGDF
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ' The exempt and taxed split follows the double-time rules: full
                            ' exemption at or below SalarioMinimoDf, otherwise half of the pay up
                            ' to the limit.
                            Res(1) = Res(0)
                            Res(3) = Res(0)

                            'Horas diday IMSS en 1/2 derecho SMGDF
                        Else
                            If Res(0) / 2 <= lExentoAcumulado Then
                                Res(1) = Res(0) / 2
                                Res(2) = Res(0) / 2
                                Res(3) = Res(0) / 2
                                'Horas diday IMSS en 1/2 superior SMGDF
                            Else
                                Res(1) = lExentoAcumulado
                                Res(2) = Res(0) - lExentoAcumulado
                                Res(3) = lExentoAcumulado
                            End If
                        End If


                    End If
                End With
            End With
            Return Res
        Catch ex As Exception
            ' As with the other helpers, a failure shows the message and returns Nothing to the
            ' caller.
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region


End Class
