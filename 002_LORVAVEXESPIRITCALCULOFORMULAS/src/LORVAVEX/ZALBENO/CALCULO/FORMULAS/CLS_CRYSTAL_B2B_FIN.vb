' Computes the concepts of a finiquito run. CLS_CRYSTAL_B2B is extended with finiquito variants of
' concept formulas and a driver, ProcesarCalculoFiniquito, that calls them in a fixed order. All
' formulas work on one shared CLS_COLLECTION_CONCEPTOS keyed by concept code: each takes captured
' input (Capturado, Cap1 to Cap3) or derives Total, then splits it into Exento and Gravado. Taxed
' remainders accumulate in PGR1 or PGR2 and EX amounts in EXEN, and later steps read those. Steps
' also read totals written earlier, such as DVIG, DVAC, 42 and 45, so the call order is part of
' the logic. Each method in this class catches its own exceptions and shows them in a message box.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports LORVAVEX.ZALBENO.CALCULO.FINIQUITOS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
''' <summary>
''' The Overridable methods here are reached through Me in the driver, so an override in a subclass
''' replaces them for the whole run.
''' </summary>
Public Class CLS_CRYSTAL_B2B_fin
    Inherits CLS_CRYSTAL_B2B

    Dim OPERACION As String

    ''' <summary>
    ''' Prices overtime concepts 10, 11, 17 and 18. Concepts 10, 17 and 18 are split between Exento
    ''' and Gravado under one shared cap, Exc = tmpSAL × 5 × tmpFactor, which is filled in the order
    ''' 10, 17, 18. Every non-exempt part, and all of 11, is added to PGR1, and EX10, EX17 and EX18
    ''' are added to EXEN at the end. Only 10, 11 and EX10 are zeroed on entry, so EX17 and EX18
    ''' keep their prior values when their concept is not captured.
    ''' </summary>
    Function p_10_HORAS_EXTRAS_FIN( _
                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                Dim tmpIngreso As Double
                Dim tmpFactor As Integer
                Dim tmpSAL As Double
                Dim T As CLS_TRABAJADOR = mTRABAJADOR
                Dim P As CLS_PERIODO = mPERIODO
                Dim Exc As Double



                ' Clearing these lets a rerun start from zero for 10 and 11. EX10 must be zero
                ' before 17 and 18 subtract it from the shared cap, so an uncaptured 10 leaves the
                ' full cap to them.
                .Item("10").Total = 0.0
                .Item("11").Total = 0.0
                .Item("EX10").Total = 0
    
                ' tmpFactor doubles the cap when concept 10's Cap1 count is 9 or more: Cap1 8
                ' gives factor 1 and Cap1 9 gives 2. The factor is taken from concept 10 even when
                ' only 17 or 18 is captured, and then it reads whatever Cap1 concept 10 holds.
                tmpFactor = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado = True Then
                    tmpSAL = GetSalarioMinimo_(T, P)
                    ' Example: tmpSAL 200 with factor 1 gives Exc 1000, and with factor 2 gives
                    ' 2000.
                    Exc = tmpSAL * 5 * tmpFactor

                    If .Item("10").Cap1 <> 0 Then
                        ' Each Cap1 unit is priced at twice an eighth of the daily wage:
                        ' SueldoDiario 400 and Cap1 4 give 400 / 8 × 2 × 4 = 400. When Cap1 is
                        ' zero, Cap2 is taken as a ready amount.
                        .Item("10").Total = T.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    Else
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' There are three cases. If the wage is not above tmpSAL, the whole amount is
                    ' Exento. Otherwise half is Exento while that half fits in Exc. Otherwise
                    ' Exento is Exc itself. Example with Exc 1000: Total 400 gives EX10 200 and
                    ' PGR1 +200, while Total 3000 gives EX10 1000 and PGR1 +2000.
                    If T.SueldoDiario <= tmpSAL Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf .Item("10").Total / 2 <= Exc Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = Exc
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - Exc)
                        .Item("10").Exento = Exc
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If

                End If
                
                ' Concept 11 is priced at three times an eighth of the daily wage per Cap1 unit.
                ' It goes wholly to Gravado and PGR1 and does not touch the shared cap.
                If .Item("11").Capturado = True Then
                    'CAPTURA DIRECTA
                    .Item("11").Total = T.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0.0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                End If
                
                ' Concept 17 is priced per whole day, not per eighth: SueldoDiario 400 and Cap1 2
                ' give 1600. Its Exento is half its total only while that half plus EX10 stays
                ' within Exc; otherwise it gets only what EX10 left of the cap.
                If .Item("17").Capturado = True Then
                    tmpSAL = GetSalarioMinimo_(T, P)
                    Exc = tmpSAL * 5 * tmpFactor

                    If .Item("17").Cap1 <> 0 Then
                        .Item("17").Total = T.SueldoDiario * 2 * .Item("17").Cap1
                    Else
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    If T.SueldoDiario <= tmpSAL Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                    ElseIf (.Item("17").Total / 2) + .Item("EX10").Total <= Exc Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2)
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = Exc - .Item("EX10").Total
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = Exc - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If
                
                ' Concept 18 follows the rule for 17, but its share of the cap is Exc minus both
                ' EX10 and EX17, so it has to be computed after both of them.
                If .Item("18").Capturado = True Then
                    tmpSAL = GetSalarioMinimo_(T, P)
                    Exc = tmpSAL * 5 * tmpFactor

                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = T.SueldoDiario * 2 * .Item("18").Cap1
                    Else
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    If T.SueldoDiario <= tmpSAL Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento


                    ElseIf (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= Exc Then
                        .Item("EX18").Total = .Item("18").Total / 2
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total / 2)
                        .Item("18").Exento = .Item("18").Total / 2
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        .Item("EX18").Total = Exc - .Item("EX10").Total - .Item("EX17").Total
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                        .Item("18").Exento = Exc - .Item("EX10").Total - .Item("EX17").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If
                End If

                ' EXEN is added to, not reset, so running this method twice in one calculation
                ' would count the exempt overtime twice.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total

            End With

        Catch ex As Exception
            ' After an error, the concepts already written keep their values and the driver
            ' continues with its next formula.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices concept 19 from one input, in this priority: Cap3 as an amount, then Cap2 as a count
    ''' priced at SueldoDiario × gPARAMS02.PrimaDominical, then Cap1 priced the same way but subject
    ''' to exclusions. The Exento part is capped at tmpSAL times a count, the excess goes to PGR1,
    ''' and EX19 goes to EXEN.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim dias As Double

            With mCONCEPTOS

                dias = .Item("DVIG").Total - .Item("DAUS").Total

                ' The block runs when any Cap is nonzero even if Capturado is False. It also runs
                ' when Capturado is True with all Caps zero, and in that case no branch sets
                ' Total.
                If .Item("19").Cap1 <> 0.0 Or .Item("19").Cap2 <> 0.0 Or .Item("19").Cap3 <> 0.0 Or .Item("19").Capturado = True Then
                    'Horas Extraordinarias (Domingo, Culto y Testificaciones)
                    If .Item("19").Cap3 <> 0 Then
                        .Item("19").Total = .Item("19").Cap3

                        Dim tmpSAL As Double = GetSalarioMinimo_(T, P)
                        ' In the Cap3 branch the cap multiplier is Cap2, so Cap3 with Cap2 zero
                        ' gives a cap of 0: EX19 is 0 and the whole amount goes to PGR1. Example:
                        ' Cap3 500, Cap2 2 and tmpSAL 200 give a cap of 400, so EX19 is 400 and
                        ' PGR1 grows by 100.
                        If .Item("19").Total > tmpSAL * .Item("19").Cap2 Then
                            .Item("EX19").Total = tmpSAL * .Item("19").Cap2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (tmpSAL * .Item("19").Cap2))
                            .Item("19").Exento = tmpSAL * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        End If

                        'Importe Capturado
                    ElseIf .Item("19").Cap2 <> 0 Then
                        ' Example: Cap2 2, SueldoDiario 300 and PrimaDominical 0.25 give 150. The
                        ' cap is 200 × 2 = 400, so all 150 is Exento.
                        .Item("19").Total = .Item("19").Cap2 * T.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim tmpSAL As Double = GetSalarioMinimo_(T, P)
                        If .Item("19").Total > tmpSAL * .Item("19").Cap2 Then
                            .Item("EX19").Total = tmpSAL * .Item("19").Cap2
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (tmpSAL * .Item("19").Cap2))
                            .Item("19").Exento = tmpSAL * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        End If

                        'Días
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' Only a whole listed key matches, and a blank key never does. These exits
                        ' skip the EXEN addition at the end.
                        If T.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & T.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                        If T.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & T.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If T.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & T.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                        ' A worker whose Descanso1 or Descanso2 is DOMINGO also leaves with
                        ' nothing priced.
                        If T.Descanso1.Trim = "DOMINGO" Or T.Descanso2.Trim = "DOMINGO" Then Exit Function
                        ' From here the Cap1 path mirrors the Cap2 path, with Cap1 as both the
                        ' count and the cap multiplier. Example: Cap1 3, SueldoDiario 600 and
                        ' PrimaDominical 0.25 give 450 against a cap of 200 × 3 = 600, so all 450
                        ' is Exento.
                        .Item("19").Total = .Item("19").Cap1 * T.SueldoDiario * gPARAMS02.PrimaDominical

                        Dim tmpSAL As Double = GetSalarioMinimo_(T, P)
                        If .Item("19").Total > tmpSAL * .Item("19").Cap1 Then
                            .Item("EX19").Total = tmpSAL * .Item("19").Cap1
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (tmpSAL * .Item("19").Cap1))
                            .Item("19").Exento = tmpSAL * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        End If
                    End If
                End If
                ' EX19 is not cleared on entry, so when no branch above sets it, the value it
                ' already held is what gets added to EXEN.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX19").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try

Exit_Procedure:
    End Function

    ''' <summary>
    ''' Fills concept 20A with a proportional day count and amount, then publishes the days as DVAC.
    ''' It also hands them to concept 21 as a captured Cap1, so p_21_PRIMA_VACACIONAL_FIN_ prices on
    ''' those days. Captured input wins. Otherwise ClaveFiniquito F09 takes a day count from
    ''' FactoresDiferentes, and any other key prorates PrestacionVacaciones over the days since the
    ''' anniversary date.
    ''' </summary>
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("20A").Capturado = True Then
                    ' Cap1 is a day count priced at SueldoDiario; when it is zero, Cap2 is the
                    ' amount. Either way the whole amount is Gravado and is added to PGR1.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * T.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        Dim DvacPro As Double = 0.0
                        Dim diasVaca As Double
                        Dim Time As Integer
                        Dim tmpImpAux As Double
                        Dim gTMP2PRIMA As Double
                        Dim diasVacaFIN As Double
                        Dim dvacas As Double
                        ' fnUltimoAniversario derives a date from FechaIngreso. If FechaBaja falls
                        ' before that date, it is moved back one year so the span never starts
                        ' after the leave date.
                        Dim aniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < aniversario Then aniversario = DateAdd(DateInterval.Year, -1, aniversario)
                        ' Days are counted inclusively: an anniversary 30 days before FechaBaja
                        ' gives a DateDiff of 30, plus 1, so 31 days.
                        Time = DateDiff(DateInterval.Day, aniversario, mFINIQUITO.FechaBaja) + 1
                        ' This is the daily accrual. PrestacionVacaciones 12 gives 12/365 per day,
                        ' so 146 days accrue 4.8 days, and SueldoDiario 300 turns that into 1440
                        ' in Total.
                        diasVaca = T.PrestacionVacaciones / 365
                        DvacPro = diasVacaFIN
                        DvacPro = DvacPro + (diasVaca * Time)
                        tmpImpAux = DvacPro * T.SueldoDiario
                        gTMP2PRIMA = (tmpImpAux + .Item("20A").Total) * (T.PrestacionPrimaVacacional / 100)
                        ' Cap1 keeps the fractional day count, which DVAC and concept 21 take over
                        ' at the end of the method.
                        .Item("20A").Cap1 = DvacPro
                        .Item("20A").Total = tmpImpAux
                        .Item("PGR1").Total = .Item("PGR1").Total + tmpImpAux
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        ' Clearing 21 here makes the hand-over at the end of this method happen on
                        ' the non-F09 path, unless 21 has a Cap3.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        ' Computes seniority years for the F09 lookup: inclusive days divided by
                        ' 365 with integer division, with a floor of 1. Example: 800 days give 2,
                        ' and 200 days give 0, which becomes 1.
                        Dim aniosAntiguedad As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        aniosAntiguedad = aniosAntiguedad \ 365
                        aniosAntiguedad = Convert.ToInt32(Decimal.Truncate(aniosAntiguedad))
                        aniosAntiguedad = IIf(aniosAntiguedad <= 0, 1, aniosAntiguedad)
                        Dim DiasVacaDif As Double = 0
                        ' Only the first row of the table is read. A table with no rows makes
                        ' Rows(0) throw, which the Catch reports, and a DBNull VACACIONES_DIF
                        ' counts as 0 days. On this path nothing is added to PGR1.
                        Dim dtAguinaldoYVacacionesAntiguedad As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", aniosAntiguedad)
                        Dim rowAguinaldoVacaciones As DataRow
                        If dtAguinaldoYVacacionesAntiguedad IsNot Nothing Then
                            rowAguinaldoVacaciones = dtAguinaldoYVacacionesAntiguedad.Rows(0)
                            DiasVacaDif = IIf(Not IsDBNull(rowAguinaldoVacaciones.Item("VACACIONES_DIF")), rowAguinaldoVacaciones.Item("VACACIONES_DIF"), 0)
                        End If
                        .Item("20A").Cap1 = DiasVacaDif
                        .Item("20A").Total = DiasVacaDif * T.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If

                ' DVAC mirrors 20A's day count for later steps. p_45A_ComplementoVales_FIN_ and
                ' d_51_ISPT_ProyectaSUBSMen_FIN add DVAC into their day totals.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' Concept 21 receives 20A's days and is marked captured only when nothing was
                ' entered for it: no Cap3, no Cap1 and not captured. A Cap1 already entered for 21
                ' is kept.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then

                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If

                End If
                

            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses how concept 21 is priced: the captured helper when 21 is captured or has a Cap3,
    ''' otherwise the proportional one. p_20A_VacacionesProporcion runs first in the driver and
    ''' usually marks 21 captured with its own day count, so that earlier step normally decides the
    ''' route.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_FIN_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
         
        Try
            With mCONCEPTOS
                Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                Dim P As CLS_PERIODO = mPERIODO

                '---Capturado
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(T, P, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(T, P, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 30 from a captured amount, from an F09 day count, or from the days between the
    ''' start of FechaBaja's year (or FechaIngreso, if later) and FechaBaja, less certain absences.
    ''' PrestacionAguinaldo is prorated over 365 days. The Exento part is then capped at 30 × tmpSAL
    ''' less the year's accumulated EX30, and the rest goes to PGR2, not PGR1.
    ''' </summary>
    Function p_30_AguinaldoProporcion( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
       
        Try
            With mCONCEPTOS
                Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim P As CLS_PERIODO = mPERIODO
                Dim T As CLS_TRABAJADOR = mTRABAJADOR
                ' Here both Cap1 and Cap2 are amounts, unlike concept 20A, where Cap1 is a day
                ' count.
                If c.Item("30").Capturado = True Then
                    If c.Item("30").Cap1 <> 0 Then
                        .Item("30").Total = c.Item("30").Cap1
                    ElseIf c.Item("30").Cap2 <> 0 Then
                        .Item("30").Total = c.Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim fechaInicialA As Date
                        Dim diasAguinaldo As Double
                        Dim Time As Integer
                        Dim tmpImpAux As Double
                        Dim dtAusentismos As DataTable
                        Dim diasAusentismos As Integer
                        Dim diasAguinaldoFIN As Integer
                        Dim rowsAusentismos() As DataRow

                        Dim consulta As String
                        ' The year comes from the leave date.
                        fechaInicialA = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                        ' A worker who joined during the year of FechaBaja counts from
                        ' FechaIngreso instead of the first day of that year.
                        If mFINIQUITO.FechaIngreso >= fechaInicialA Then fechaInicialA = mFINIQUITO.FechaIngreso


                        dtAusentismos = T.GetAusentismos
                        If (dtAusentismos IsNot Nothing) Then
                            ' DataTable.Select takes dates between # in month/day/year order,
                            ' hence the MM/dd/yyyy format. Each row of type F, P, X or S inside
                            ' the span counts as one day and comes off the day count.
                            consulta = "(fecha_ausentismo>=#" & Format(fechaInicialA, "MM/dd/yyyy") & "#)" _
                                    & " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" _
                                    & " AND (tipo_ausentismo IN ('F','P','X','S'))"
                            rowsAusentismos = dtAusentismos.Select(consulta)
                            diasAusentismos = rowsAusentismos.Length
                        End If

                        ' Example: a DateDiff of 89 days less 4 absences is 85, plus 1 for the
                        ' inclusive end is 86. A FechaBaja before the start gives 0 days. If
                        ' GetAusentismos returns Nothing, no absences are subtracted.
                        Time = DateDiff(DateInterval.Day, fechaInicialA, mFINIQUITO.FechaBaja)
                        Time = Time - diasAusentismos
                        If mFINIQUITO.FechaBaja >= fechaInicialA Then
                            Time = Time + 1
                        Else
                            Time = 0
                        End If
                        ' With PrestacionAguinaldo 15, those 86 days give 15/365 × 86 ≈ 3.53 days
                        ' in Cap1. At SueldoDiario 300 that is about 1060.27 in Total.
                        diasAguinaldo = T.PrestacionAguinaldo / 365
                        diasAguinaldoFIN = Time

                        tmpImpAux = diasAguinaldo * diasAguinaldoFIN * T.SueldoDiario

                        c.Item("30").Cap1 = diasAguinaldo * diasAguinaldoFIN
                        .Item("30").Total = tmpImpAux
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        Dim aniosAntiguedad As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        aniosAntiguedad = aniosAntiguedad \ 365
                        aniosAntiguedad = Convert.ToInt32(Decimal.Truncate(aniosAntiguedad))
                        aniosAntiguedad = IIf(aniosAntiguedad <= 0, 1, aniosAntiguedad)
                        ' On F09 the day count AGUINALDO_DIF is held in an Integer, so a
                        ' fractional table value is rounded on assignment. A missing row and a
                        ' DBNull behave as on the 20A path.
                        Dim DiasAgDif As Integer = 0
                        Dim dtAguinaldoYVacacionesAntiguedad As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", aniosAntiguedad)
                        Dim rowAguinaldoVacaciones As DataRow
                        If dtAguinaldoYVacacionesAntiguedad IsNot Nothing Then
                            rowAguinaldoVacaciones = dtAguinaldoYVacacionesAntiguedad.Rows(0)
                            DiasAgDif = IIf(Not IsDBNull(rowAguinaldoVacaciones.Item("AGUINALDO_DIF")), rowAguinaldoVacaciones.Item("AGUINALDO_DIF"), 0)
                        End If
                        c.Item("30").Cap1 = DiasAgDif
                        .Item("30").Total = DiasAgDif * T.SueldoDiario

                    End If
                End If

                ' Computes the exempt room: 30 × tmpSAL less the EX30 already accumulated this
                ' year, never below 0. Example: tmpSAL 200 gives 6000, and with 1000 accumulated
                ' the room is 5000. A Total of 7000 then yields EX30 5000, PGR2 +2000 and Gravado
                ' 2000, while a Total of 4000 is all Exento.
                Dim sal As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                sal = sal - mANUALES.Item("EX30").AcumuladoAnual
                sal = IIf(sal < 0, 0, sal)
                If .Item("30").Total > sal Then
                    .Item("EX30").Total = sal
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = sal
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    ' In this branch the amount added is Total − EX30, which is 0, so PGR2 does
                    ' not change.
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 32 as a day count times a daily rate. Captured input applies only when
    ''' ClaveFiniquito is not F05. Otherwise the first nonzero of AntiguedadMonto,
    ''' IndemnizacionMeses (30 days each), IndeminizacionDias and AntiguedadDias sets Cap1 and
    ''' Total. The rate is SueldoDiario, except on F05, where the concept's own Cap3 is the rate. No
    ''' Exento split is made here; c_EXENTOS_INDEMNIZACION_ does it later.
    ''' </summary>
    Function p_32_Indemnizacion( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
     
        Try

            Dim c As CLS_CONCEPTO = mCONCEPTOS.Item("32")
            ' On F05 a captured 32 still goes to the Else branch, so its Cap1 and Total are
            ' overwritten from the CLS_FINIQUITO fields, with Cap3 as the rate.
            If c.Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' The inputs are tried in order: Cap1 as days at SueldoDiario (10 days at 300 give
                ' 3000), then Cap2, then Cap3 as amounts. If all are zero, Total is 0.
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' A given amount is turned into days by dividing by the wage: 9000 at
                    ' SueldoDiario 300 gives Cap1 30. For months, IndemnizacionMeses 3 gives 90
                    ' days, which is 27000 at 300. If every field is zero, Cap1 and Total keep
                    ' their prior values.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        c.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        c.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        c.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        c.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        c.Cap1 = mFINIQUITO.IndeminizacionDias
                        c.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        c.Cap1 = mFINIQUITO.AntiguedadDias
                        c.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                
                Else
                    ' On F05 the same priority applies with Cap3 as the rate. With Cap3 0,
                    ' AntiguedadMonto / Cap3 is a Double division, so it yields an infinite Cap1
                    ' instead of an exception.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        c.Cap1 = mFINIQUITO.AntiguedadMonto / c.Cap3
                        c.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        c.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        c.Total = (mFINIQUITO.IndemnizacionMeses * 30) * c.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        c.Cap1 = mFINIQUITO.IndeminizacionDias
                        c.Total = mFINIQUITO.IndeminizacionDias * c.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        c.Cap1 = mFINIQUITO.AntiguedadDias
                        c.Total = mFINIQUITO.AntiguedadDias * c.Cap3
                    End If
                End If
                    

            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 32A from captured amounts. Otherwise, when ClaveFiniquito is F03 or the
    ''' worker's Antiguedad is at least 15, it uses AntiguedadDias turned into years. Exento is set
    ''' to 0, so the whole Total is Gravado until c_EXENTOS_INDEMNIZACION_ reassigns Exento. When
    ''' neither condition holds and nothing is captured, Total is left as it was.
    ''' </summary>
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try

            With mCONCEPTOS
                Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim salario As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                Dim dias As Double

                ' Both Cap1 and Cap2 are amounts here.
                If .Item("32A").Capturado = True Then
                    If .Item("32A").Cap1 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap1
                    ElseIf .Item("32A").Cap2 <> 0 Then
                        .Item("32A").Total = .Item("32A").Cap2
                    Else
                        .Item("32A").Total = 0
                    End If
                Else

                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        dias = mFINIQUITO.AntiguedadDias
                        ' Years are rounded up when the fraction is 0.49 or more; otherwise they
                        ' keep their fraction and are not truncated. Example: 2000 days give 5.479
                        ' years, which stay 5.479; 2010 days give 5.507, which becomes 6; 2190
                        ' days give exactly 6.
                        dias /= 365

                        If (dias - Decimal.Truncate(dias)) >= 0.49 Then
                            dias = Decimal.Add(Decimal.Truncate(dias), Decimal.One)
                        Else
                            dias = mFINIQUITO.AntiguedadDias / 365

                        End If
                        ' Cap1 is the rounded years times Antiguedad × 365, and Total prices Cap1
                        ' at SueldoDiario. Example: 6 years and Antiguedad 5.5 give 6 × 2007.5 =
                        ' 12045 days.
                        .Item("32A").Cap1 = dias * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
                    End If

                    ' For a worker on F03 who also has 15 or more years, both blocks run. The
                    ' second block recomputes the same values, so the result does not change.
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        dias = mFINIQUITO.AntiguedadDias
                        dias /= 365

                        If (dias - Decimal.Truncate(dias)) >= 0.49 Then
                            dias = Decimal.Add(Decimal.Truncate(dias), Decimal.One)
                        Else
                            dias = mFINIQUITO.AntiguedadDias / 365
                           
                        End If
                        .Item("32A").Cap1 = dias * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
                    End If
                End If
                .Item("32A").Exento = 0
                .Item("32A").Gravado = .Item("32A").Total - .Item("32A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 32B only from captured input, taking Cap1 and then Cap2 as amounts. In every
    ''' case Exento is reset to 0, so the whole Total is Gravado, including a Total left from before
    ''' when nothing is captured.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills concept 33 using a daily base capped at twice gPARAMS02.SalarioMinimoZona. A captured
    ''' Cap1 counts days at that base, and Cap2 is an amount. Otherwise, for ClaveFiniquito F03 or
    ''' an Antiguedad of 15 or more, Total is base × PrimaAntiguedad × the years from
    ''' mFINIQUITO.Antiguedad, and Cap1 holds PrimaAntiguedad. Exento is left to
    ''' c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Dim anios As Double
        Try
            Dim tmpSAL As Double = gPARAMS02.SalarioMinimoZona
            With mCONCEPTOS.Item("33")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' Example: SalarioMinimoZona 200 caps the base at 400, so SueldoDiario 500
                        ' is priced at 400 and SueldoDiario 350 at 350. Cap1 12 then gives 4800 or
                        ' 4200.
                        If mTRABAJADOR.SueldoDiario > tmpSAL * 2 Then
                            .Total = .Cap1 * (tmpSAL * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        anios = mFINIQUITO.Antiguedad
                        ' Unlike 32A, years with a fraction below 0.49 are truncated: 7.6 gives 8,
                        ' 7.49 gives 8, and 7.3 gives 7.
                        If (anios - Decimal.Truncate(anios)) >= 0.49 Then
                            anios = Decimal.Add(Decimal.Truncate(anios), Decimal.One)
                        Else
                            anios = Decimal.Truncate(anios)
                        End If
                        If mTRABAJADOR.SueldoDiario > tmpSAL * 2 Then
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            ' Example: base 400, PrimaAntiguedad 12 and 8 years give 400 × 12 × 8
                            ' = 38400.
                            .Total = (tmpSAL * 2) * mFINIQUITO.PrimaAntiguedad * anios

                        Else
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * anios

                        End If
                    End If

                    '---Si tiene 15 años o mas
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        ' This repeats the F03 calculation. When both conditions hold, the same
                        ' values are written twice.
                        anios = mFINIQUITO.Antiguedad
                        If (anios - Decimal.Truncate(anios)) >= 0.49 Then
                            anios = Decimal.Add(Decimal.Truncate(anios), Decimal.One)
                        Else
                            anios = Decimal.Truncate(anios)
                        End If
                        If mTRABAJADOR.SueldoDiario > tmpSAL * 2 Then
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = (tmpSAL * 2) * mFINIQUITO.PrimaAntiguedad * anios
                        Else
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * anios

                        End If
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 40B is captured, Cap1 becomes its amount. Whatever 40B.Total holds at this point,
    ''' captured or not, is then added to PGR1 as fully Gravado.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            'ANTES EXENTO NOMINA, CAMBIO A PGR1 27-04-2017
            With mCONCEPTOS
                TRABAJADOR = mTRABAJADOR
                
                If .Item("40B").Capturado = True Then .Item("40B").Total = .Item("40B").Cap1
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                .Item("40B").Exento = 0.0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses Cap2 when it is nonzero, otherwise Cap1, as concept 41A's amount, and copies it to 53E.
    ''' The amount, captured or not, is then added wholly to PGR1.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            With mCONCEPTOS
                TRABAJADOR = mTRABAJADOR

                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then .Item("41A").Total = .Item("41A").Cap2
                    If .Item("41A").Cap2 = 0 Then .Item("41A").Total = .Item("41A").Cap1
                    .Item("53E").Total = .Item("41A").Total
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
                .Item("41A").Exento = 0.0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices a captured Cap1 at SueldoDiario (Cap1 2 at 300 gives 600) and copies the amount into
    ''' 40B with Exento 0. The driver has already run p_40B_PREMIO_PUNTUALIDAD_A_FIN_ by this point,
    ''' so the copy does not pass through PGR1 again; only 41C's Total is added here.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            'ANTES EXENTO NOMINA, CAMBIO A PGR1 27-04-2017
            With mCONCEPTOS
                TRABAJADOR = mTRABAJADOR

                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * TRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0.0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                .Item("41C").Exento = 0.0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settles concept 44 as fully Exento. Captured input takes the first nonzero of Cap1 to Cap3.
    ''' Otherwise the amount is the saldo 54 balance plus this run's concept 42. EX44 is assigned
    ''' here and p_44A_LiquidacionFondoAhorroEmpresa adds to it, so this method must run first.
    ''' </summary>
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If


                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else

                    ' Example: a saldo of 5000 and a concept 42 of 300 give Total and Exento 5300.
                    ' When mSALDOS.Item("54") is Nothing, 42 is added onto whatever Total and
                    ' Exento already held.
                    If mSALDOS.Item("54") IsNot Nothing Then

                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for concept 44A, using saldo 54A. It adds its
    ''' Exento to EX44 instead of replacing it, so EX44 ends as the sum of both. Concept 42 is added
    ''' here as well, so it enters both 44 and 44A.
    ''' </summary>
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0

                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento
                Else

                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo

                    End If

                    .Total = .Total + mCONCEPTOS.Item("42").Total
                    .Exento = .Exento + mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + .Exento
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 45 and splits it against a cap. The day count DiaHab comes from DNOM when
    ''' DNOM is nonzero, otherwise from DVIG, plus SEPD and DPEND. The cap Topado is
    ''' SalarioMinimoZona per such day. A captured Cap1 is the amount; otherwise it is SueldoDiario
    ''' × days × a percentage chosen by whether TipoTrabajador starts with S. A nonzero Cap2 skips
    ''' the split, leaving Exento, Gravado, EX49, EXEN and PGR1 untouched.
    ''' </summary>
    Function p_45_ValesDespensa_FIN( _
                             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasVales As Double
        Dim DiaHab As Integer
        Dim Resto As Integer
        Dim AcumVales As Double
        Dim TMPVales As Double
        Dim ValesCap As Double
        Dim Importe As Double
        Dim ImporteVal As Double
        Dim ImporteNom As Double
        Dim Topado As Double
        Dim SM As Double
        Dim MesDef As Integer

        Dim CADENA As String
        Dim RWDESC() As DataRow
        Try
            With mCONCEPTOS

                Dim VigAC As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                VigAC += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)

                ' DiaHab is an Integer, so fractional day totals are rounded on assignment. When
                ' DVIG and DNOM are both zero, no branch runs and DiaHab starts at 0.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    DiaHab = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    DiaHab = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    DiaHab = .Item("DNOM").Total
                End If
                
                DiaHab = DiaHab + .Item("SEPD").Total + .Item("DPEND").Total
                SM = gPARAMS02.SalarioMinimoZona
                ' SM × 30 / 30 × DiaHab reduces to SM × DiaHab: SM 200 with 10 days gives 2000,
                ' and 0 days give a Topado of 0.
                Topado = SM * 30
                Topado = Topado / 30 * DiaHab

                ImporteVal = 0
                .Item("45").Total = ImporteVal

                If .Item("45").Capturado = True Then
                    ImporteVal = .Item("45").Cap1
                Else
                    Dim porcporc As Double

                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        porcporc = gPARAMS02.ValesDespensaSp
                    Else
                        porcporc = gPARAMS02.ValesDespensaCp
                    End If
                    ' Example: SueldoDiario 300, 10 days and a percentage of 0.1 give 300.
                    ImporteVal = mTRABAJADOR.SueldoDiario * DiaHab * porcporc

                End If
                .Item("45").Total = ImporteVal

                If ImporteVal <> 0 And .Item("45").Cap2 = 0 Then
                    If Topado > 0 Then
                        If ImporteVal + mANUALES.Item("45").AcumuladoMensual > Topado Then
                            ImporteVal = Topado
                        End If
                    End If

                    ' An exact .5 fraction rounds down and anything above it rounds up: 300.5
                    ' gives 300, and 300.51 gives 301.
                    ImporteVal = IIf(ImporteVal - Decimal.Truncate(ImporteVal) > 0.5, Decimal.Add(Decimal.Truncate(ImporteVal), Decimal.One), Decimal.Truncate(ImporteVal))
                    ' The voucher is fully exempt while it plus this month's accumulation stays
                    ' within the cap. Otherwise the exempt part is what remains of the cap.
                    ImporteNom = IIf(.Item("45").Total + mANUALES.Item("45").AcumuladoMensual <= Topado, .Item("45").Total, Math.Max(Topado - mANUALES.Item("45").AcumuladoMensual, 0))

                    ' Example: Total 300, a monthly accumulation of 1800 and Topado 2000 give
                    ' 2100, which exceeds 2000. Exento is then 2000 − 1800 = 200, EXEN gets 200
                    ' and PGR1 gets the other 100. With an accumulation of 2500, Exento is 0 and
                    ' all 300 goes to PGR1.
                    .Item("EX49").Total = ImporteNom

                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX49").Total
                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("45").Total - .Item("EX49").Total)
                    .Item("45").Exento = ImporteNom
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices concept 45A only from captured input and sends it wholly to Gravado and PGR1. Cap2 is
    ''' taken as an uncapped amount. Otherwise Cap1 is a 30-day amount, prorated by this run's days
    ''' (DVIG + DVAC + SEPD + DPEND − DAUS + DIASO) and capped at round(tmpSAL × 30). When nothing
    ''' is captured, Total stays 0 from the reset.
    ''' </summary>
    Function p_45A_ComplementoVales_FIN_( _
                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim C As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim Dnoim As Double
                Dim DiasMens As Double
                Dim AcumDNOIM As Double
                Dim DiasTotal As Double
                Dim SM As Double
                Dim Topado As Double


                .Item("45A").Total = 0
                Trabajador.LoadKardexBasico()

                DiasMens = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dnoim = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                Dnoim = Dnoim - .Item("DAUS").Total + .Item("DIASO").Total
                AcumDNOIM = C.Item("DVIG").AcumuladoMensual + C.Item("DVAC").AcumuladoMensual + C.Item("SEPD").AcumuladoMensual + C.Item("DPEND").AcumuladoMensual
                AcumDNOIM = AcumDNOIM - C.Item("DAUS").AcumuladoMensual + C.Item("DIASO").AcumuladoMensual

                DiasTotal = Dnoim + AcumDNOIM
                SM = GetSalarioMinimo_(Trabajador, mPERIODO)
                Topado = SM * 30
                Topado = Math.Round(Topado, 0)

                If .Item("45A").Capturado = True Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Example: Cap1 900 over 10 days gives 300, and with tmpSAL 200 the cap is
                        ' 6000, so 300 stands. A Cap1 of 30000 over 10 days gives 10000, which is
                        ' cut to 6000.
                        .Item("45A").Total = .Item("45A").Cap1 / 30 * Dnoim
                        If .Item("45A").Total > Topado Then .Item("45A").Total = Topado
                    End If
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------
    '-       p_49Y_LiquidacionCajaAhorro
    '----------------------------------------------------------------------
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' When 49Y is captured, its amount is the first nonzero of Cap1 to Cap3. Otherwise it is
        ' the saldo 64 balance, and without that saldo it keeps its prior Total. No Exento or
        ' Gravado is set here.
        Try
            With mCONCEPTOS.Item("49Y")
                Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("49Z")
                Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Only captured input sets 49Z; otherwise its Total is left as it was.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN( _
                     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Projects concept 51 on the month. The base is PGR1 plus its monthly accumulation, or a
        ' captured PGR1 Cap1 alone. The charge is the table 113 formula on that base, less the
        ' IMP1 already accumulated. The credit is table 115's CuotaFija, less the CRED already
        ' accumulated. A positive net goes to 51; a net of zero or less goes to 51A, prorated by
        ' this run's days over 30. Because it is Overridable and called through Me, a subclass can
        ' replace it.
        Dim T As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim temp_impuestos As Double
        Dim tmp_cred As Double
        Dim tmp_ispt As Double
        Dim ingreso, credito, tmp_sub As CLS_TABLAS_IMPUESTOS
        Dim cuota, exedente As Double
        Dim secuencias_por_mes_restantes As Int32
        Dim pread, sual As Double
        Try

            T = mTRABAJADOR
            Periodo = mPERIODO
            With mCONCEPTOS

                secuencias_por_mes_restantes = Periodo.SecuenciasMes - Periodo.SecuenciaActual + 1
                ' pread sums DVIG, DVAC, SEPD and DPEND. It is used only to prorate a non-positive
                ' net into 51A.
                pread = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                If secuencias_por_mes_restantes <= 0 Then
                    secuencias_por_mes_restantes = 1
                End If
                ' A captured PGR1 replaces both its Total and the base, so the month's accumulated
                ' PGR1 is not added in that case.
                If .Item("PGR1").Capturado = True Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    temp_impuestos = .Item("PGR1").Total
                Else
                    temp_impuestos = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual

                End If
                
                ingreso = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(temp_impuestos)
                credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(temp_impuestos)
                tmp_sub = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(temp_impuestos)

                
                'ISPT proyectado
                If .Item("IMP1").Capturado = True Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                Else

                    Dim i As Double
                    i = ingreso.LimiteInferior
                    cuota = ingreso.CuotaFija
                    exedente = (ingreso.Excedente) / 100
                    ' Example: base 10000, LimiteInferior 7000, Excedente 10 and CuotaFija 500
                    ' give (3000 × 0.10) + 500 = 800. With 300 of IMP1 already accumulated this
                    ' month, IMP1 is 500.
                    sual = ((temp_impuestos - i) * exedente) + cuota

                    tmp_ispt = sual

                    .Item("IMP1").Total = tmp_ispt - mANUALES.Item("IMP1").AcumuladoMensual

                End If
               

                'Credito proyectado
                If .Item("CRED").Capturado = True Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                Else

                    ' CRED takes CuotaFija from the table 115 row for the same base, less the
                    ' month's accumulated CRED. Example: CuotaFija 200 with nothing accumulated
                    ' gives 200.
                    tmp_cred = tmp_sub.CuotaFija
                    .Item("CRED").Total = tmp_cred - mANUALES.Item("CRED").AcumuladoMensual

                End If
                

                'ISPT total
                Dim tmp_ispt_total As Double
                tmp_ispt_total = .Item("IMP1").Total - .Item("CRED").Total

                ' Example: IMP1 500 and CRED 200 give 300 in 51 and 0 in 51A. IMP1 100 and CRED
                ' 250 give −150, which over 15 days becomes −150 / 30 × 15 = −75, stored in 51A as
                ' a negative number.
                If tmp_ispt_total > 0 Then
                    .Item("51").Total = tmp_ispt_total
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    tmp_ispt_total = tmp_ispt_total / 30 * pread

                    .Item("51A").Total = tmp_ispt_total

                End If

                ' Captured values override the computed split. 51A is checked last, so if both are
                ' captured, 51A keeps its Cap1 and 51 becomes 0.
                If .Item("51").Capturado = True Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado = True Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" & T.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Mirrors concept 45's Total into 53, with a captured Cap1 taking precedence and a
            ' negative 45 giving 0. For this reason it must run after p_45_ValesDespensa_FIN.
            With mCONCEPTOS

                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                ElseIf .Item("45").Total < 0 Then
                    .Item("53").Total = 0
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    '===================================================================================================================================
    '       54B_DevFondoAhorroTrabajador
    '
    '==================================================================================================================================
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            ' When 54B is not captured and saldo 54 exists, 54B is saldo 54 plus twice this run's
            ' concept 42, less the year's accumulated 54B, plus saldo 54A when present. Example:
            ' 5000 + 2 × 300 − 0 + 4000 = 9600. Without saldo 54, Total is left as it was, even if
            ' saldo 54A exists.
            Dim acumFondoAhorro As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
                Dim tmpC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + (tmpC.Item("42").Total * 2) - acumFondoAhorro
                        If mSALDOS.Item("54A") IsNot Nothing Then .Total += mSALDOS.Item("54A").Saldo
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Resets concept 58, then takes a captured Cap1. Otherwise, when DVIG is nonzero, it
        ' charges either the fixed gPARAMS02.CuotaSindicalMonto or 3% of the daily wage per day.
        Try

            Dim P As CLS_PERIODO = mPERIODO
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim diasTrab As Double

            With mCONCEPTOS
                Dim tmpSAL As Double = gPARAMS02.SalarioMinimoZona
                Dim c As CLS_COLLECTION_CONCEPTOS = mANUALES
                '---Quita el concepto de centro social (cuota sindical) de las companias 001, 002, 003, 004, 006, 009 y 012 
                .Item("58").Total = 0.0
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else

                    If .Item("DVIG").Total <> 0 Then

                        ' The fixed amount applies in two cases. The first is CategoriaFactor S
                        ' with a nonzero monto and a company key outside the listed ones. The
                        ' second is company 005 with a branch other than 005, which needs no
                        ' CategoriaFactor check. Other CategoriaFactor S workers fall to the
                        ' percentage rule, and everyone else keeps 0.
                        If (T.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                            T.ClaveCompania.Trim <> "001" And T.ClaveCompania.Trim <> "002" And T.ClaveCompania.Trim <> "003" And _
                            T.ClaveCompania.Trim <> "004" And T.ClaveCompania.Trim <> "006" And T.ClaveCompania.Trim <> "012" And _
                            T.ClaveCompania.Trim <> "009") Or _
                            (T.ClaveCompania.Trim = "005" And T.ClaveSucursal.Trim <> "005") Then

                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        ElseIf T.CategoriaFactor.Trim = "S" Then

                            ' Days are DVIG + DPEND − DAUS. Example: SueldoDiario 300 over 10 days
                            ' gives 300 × 0.03 × 10 = 90.
                            diasTrab = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                            .Item("58").Total = T.SueldoDiario * 0.03 * diasTrab
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Applies only to company keys 009 and 012 with CategoriaFactor S and a DNOM of at least
        ' 1. It takes a captured Cap1, or the amount that brings the month's accumulated 58A up to
        ' 69. Example: 40 accumulated gives 29. At 69 or more, Total is not written and keeps its
        ' prior value.
        Try
            With mCONCEPTOS
                Dim c As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim P As CLS_PERIODO = mPERIODO
                Dim T As CLS_TRABAJADORc = mTRABAJADOR

                If (T.ClaveCompania.Trim = "009") Or (T.ClaveCompania.Trim = "012") Then
                    If T.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado = True Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If c.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - c.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Follows the same rule as 58A, with a monthly target of 5: 3 accumulated gives 2, and 5
        ' or more leaves Total as it was.
        Try
            With mCONCEPTOS
                Dim c As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim P As CLS_PERIODO = mPERIODO
                Dim T As CLS_TRABAJADORc = mTRABAJADOR

                If (T.ClaveCompania.Trim = "009") Or (T.ClaveCompania.Trim = "012") Then
                    If T.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado = True Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If c.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - c.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Charges concept 66 only when concept 56 already has a nonzero Total in this run; in the
        ' driver, d_56_CreditoInfonavit is called before it. A captured value is the first nonzero
        ' of Cap1 to Cap3, else 0. Otherwise 66 tops the bimonthly accumulated 66 up to
        ' gPARAMS02.PolizaSeguroInfonavit. Example: a policy of 15 with 10 accumulated gives 5; 15
        ' or more gives 0.
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim c As CLS_COLLECTION_CONCEPTOS = mANUALES
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado = True Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        If c.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - c.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function
    '----------------------------------------------------------------------
    '-                       d_99_SobreGiroFin_
    '----------------------------------------------------------------------
    Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                Dim P As CLS_PERIODO = mPERIODO
                ' Only a captured Cap1 sets concept 99; otherwise its Total is left as it was.
                If .Item("99").Capturado = True Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------
    '-               c_DINCAP_DiasIncapacidadEGFIN
    '----------------------------------------------------------------------
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dtAusentismos As DataTable
        Dim fechaInicial As Date
        Dim fechaFinal As Date
        Dim Diasi As Integer = 0
        Dim DIncapH As Integer = 0, DIncap As Integer = 0
        Dim rowsAusentismos() As DataRow
        Dim CONSULTA As String
        Dim T As CLS_TRABAJADORc = mTRABAJADOR
        Dim P As CLS_PERIODO = mPERIODO
        Try

            With mCONCEPTOS
                If .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fechaInicial = P.FechaCorteInicial
                        fechaFinal = P.FechaCorteFinal
                    Else
                        fechaInicial = P.FechaInicial
                        fechaFinal = P.FechaFinal
                    End If


                    ' Example: if FechaUltimoMov falls on the tenth day of a fifteen-day window,
                    ' only the last six days are searched.
                    If (T.FechaUltimoMov >= fechaInicial) And (T.FechaUltimoMov <= fechaFinal) Then
                        fechaInicial = T.FechaUltimoMov
                    End If

                    dtAusentismos = T.GetAusentismos
                    If dtAusentismos IsNot Nothing Then
                        ' Dates go in as month/day/year between #, as DataTable.Select expects.
                        CONSULTA = "(fecha_ausentismo>=#" & Format$(fechaInicial, "MM/dd/yyyy") & "#)" _
                               & " AND (fecha_ausentismo<=#" & Format$(fechaFinal, "MM/dd/yyyy") & "#)" _
                               & " AND (tipo_ausentismo IN ('I'))"
                        rowsAusentismos = dtAusentismos.Select(CONSULTA)
                        DIncap = rowsAusentismos.Length
                    End If
                    .Item("DINCAP").Total = DIncap
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function

    '----------------------------------------------------------------------
    '-               c_DIASF_DiasFaltaInjustificada_FIN
    '----------------------------------------------------------------------
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets DIASF from a captured Cap1. Otherwise, only when gPARAMS02.PagoVigencia is NO, it
        ' counts the rows in gdtFALTAS whose cve146 equals the worker's trimmed Clave. With any
        ' other PagoVigencia and no capture, DIASF is left as it was.
        Dim fechaInicial As Date
        Dim fechaFinal As Date
        Dim Diasf As Integer = 0
        Dim rowsAusentismos() As DataRow
        Dim CONSULTA As String
        Dim T As CLS_TRABAJADORc = mTRABAJADOR
        Dim P As CLS_PERIODO = mPERIODO

        Try

            With mCONCEPTOS
                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaInicial = P.FechaCorteInicial
                            fechaFinal = P.FechaCorteFinal
                        Else
                            fechaInicial = P.FechaInicial
                            fechaFinal = P.FechaFinal
                        End If

                        If (T.FechaUltimoMov >= fechaInicial) And (T.FechaUltimoMov <= fechaFinal) Then
                            fechaInicial = T.FechaUltimoMov
                        End If

                        CONSULTA = "(cve146='" & T.Clave.Trim & "')"
                        rowsAusentismos = gdtFALTAS.Select(CONSULTA)
                        Diasf = rowsAusentismos.Length

                        ' For ClaveTipoNomina 1 the count is capped at 6: 8 rows give 6, and 4
                        ' rows stay 4.
                        If ((T.ClaveTipoNomina.Trim = "1") And (Diasf > 6)) Then
                            Diasf = 6
                        End If

                        .Item("DIASF").Cap1 = Diasf
                        .Item("DIASF").Total = Diasf
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try

    End Function

    '----------------------------------------------------------------------
    '-            c_DVIG_DiasTrabajados_FIN
    '----------------------------------------------------------------------
    Function c_DVIG_DiasTrabajados_FIN( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Sets DVIG from Cap1 when it is nonzero or captured. Otherwise DVIG is T.DiasTrabajados
        ' less DVAC, with a 15-day ceiling at month end for workers whose type is not SA, when
        ' PagoConfianza is on and the period has at least 15 days. Negative results become 0.
        Dim DiasT As Integer = 0
        Dim tmpTime As Long
        Dim T As CLS_TRABAJADORc = mTRABAJADOR
        Dim P As CLS_PERIODO = mPERIODO

        Try
            With mCONCEPTOS

                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        If T.TipoTrabajador.Trim <> "SA" And P.IsMesFin Then
                            ' Example: DiasTrabajados 20 and DVAC 3 in such a period give 15 − 3 =
                            ' 12. With DiasTrabajados 12 the ceiling does not apply, and DVIG is
                            ' 12 − 3 = 9.
                            If P.Dias >= 15 And T.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = T.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = T.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = T.DiasTrabajados - .Item("DVAC").Total
                    End If

                End If

                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & T.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------
    '-               c_DAUS_DiasAusentismos_FIN
    '----------------------------------------------------------------------
    Function c_DAUS_DiasAusentismos_FIN( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut dates,
        ' stores the count in DAUS and subtracts it from DVIG, with a floor of 0. Because it
        ' subtracts from DVIG, it must run after DVIG is set and only once per run.
        Dim dtAusentismos As DataTable
        Dim fechaInicial As Date
        Dim fechaFinal As Date
        Dim Diasi As Integer = 0
        Dim DIncapH As Integer = 0, DIncap As Integer = 0
        Dim rowsAusentismos() As DataRow
        Dim CONSULTA As String
        Dim T As CLS_TRABAJADORc = mTRABAJADOR
        Dim P As CLS_PERIODO = mPERIODO
        Dim mes_numero As Integer
        Dim anio As Integer
        Try

            mes_numero = CInt(P.FechaCorteFinal.Month.ToString) - 1
            anio = CInt(P.FechaCorteFinal.Year.ToString)
            If mes_numero <= 0 Then
                mes_numero = 12
                anio -= 1
            End If

            fechaInicial = CDate("23/" & mes_numero & "/" & anio)
            fechaFinal = CDate("22/" & P.FechaCorteFinal.Month.ToString & "/" & P.FechaCorteFinal.Year.ToString)

            dtAusentismos = T.GetAusentismos
            If dtAusentismos IsNot Nothing Then

                ' The filter uses the period's FechaCorteInicial and FechaCorteFinal, with one day
                ' per row. Example: DVIG 15 with 4 matching rows leaves 11, and with 20 rows
                ' leaves 0.
                CONSULTA = "(fecha_ausentismo>=#" & Format$(P.FechaCorteInicial, "MM/dd/yyyy") & "#)" _
                            & " AND (fecha_ausentismo<=#" & Format$(P.FechaCorteFinal, "MM/dd/yyyy") & "#)" _
                    & " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                rowsAusentismos = dtAusentismos.Select(CONSULTA)
                Diasi = rowsAusentismos.Length

            End If

            With mCONCEPTOS
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = Diasi
                .Item("DVIG").Total -= .Item("DAUS").Total

                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
               
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN( _
                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Rounds the net TOTA = PERC − DEDU to a whole number and books the difference in REDO,
        ' which is added to DEDU so that PERC − DEDU still equals TOTA. Example: 1000.40 − 200 =
        ' 800.40 gives TOTA 800, REDO 0.40 and DEDU 200.40; a net of 800.60 gives TOTA 801, REDO
        ' −0.40 and DEDU 199.60.
        Dim tmptota As Double
        Dim tmpredo As Double
        Dim tmptota1 As Double

        Try

            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round rounds halves to even, so 800.50 gives 800 and 801.50 gives 802.
                tmptota1 = Math.Round(.Item("TOTA").Total, 0)
                tmpredo = .Item("TOTA").Total - tmptota1
                tmpredo = Math.Round(tmpredo, 2)
                .Item("REDO").Total = tmpredo

                .Item("TOTA").Total = tmptota1
                .Item("DEDU").Total = .Item("DEDU").Total + .Item("REDO").Total

            End With


        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Shares one exempt limit, TOP = SalarioMinimoDf × 90 × years, among concepts 32, 32A and
        ' 33, filled in that order. It writes EX32, EX32A and EX33, each concept's Exento and its
        ' Gravado remainder. It must run after the three totals are final.
        Dim EX32 As Double
        Dim EX32A As Double
        Dim EX33 As Double
        Dim AUX_EXE As Double
        Dim AUX_EXEA As Double
        Dim AUX_EXE3 As Double
        Dim AUX_IND As Double
        Dim ANIOS As Integer
        Dim SM As Double
        Dim TOP As Double
        Dim TMPIMP As Double
        Dim T As CLS_TRABAJADORc = mTRABAJADOR
        Dim P As CLS_PERIODO = mPERIODO

        Try

            ' Math.Round rounds halves to even, so an Antiguedad of 2.5 gives 2 years and 3.5
            ' gives 4. Zero years make TOP 0, and then no non-negative amount gets any exemption.
            ANIOS = Math.Round(T.Antiguedad, 0)
            SM = gPARAMS02.SalarioMinimoDf
            TOP = SM * 90 * ANIOS

            With mCONCEPTOS
                TMPIMP = .Item("32").Total + .Item("32A").Total + .Item("33").Total
                AUX_IND = .Item("32").Total
                AUX_EXEA = .Item("32A").Total
                AUX_EXE3 = .Item("33").Total

                EX32 = 0.0
                EX32A = 0.0
                EX33 = 0.0
                If TMPIMP > 0 Then
                    If TMPIMP <= TOP Then
                        EX32 = AUX_IND
                        EX32A = AUX_EXEA
                        EX33 = AUX_EXE3
                    Else
                        ' Example: SM 200 and 5 years give TOP 90000. Totals of 60000, 20000 and
                        ' 30000 sum to 110000, so EX32 is 60000, EX32A is 20000 and EX33 gets the
                        ' remaining 10000. If 32 alone reaches TOP, 32A and 33 get no exemption.
                        If AUX_IND >= TOP Then
                            EX32 = TOP
                        Else
                            EX32 = AUX_IND

                            If AUX_EXEA >= TOP - EX32 Then
                                EX32A = TOP - EX32
                            Else
                                EX32A = AUX_EXEA

                                If AUX_EXE3 >= TOP - EX32 - EX32A Then
                                    EX33 = TOP - EX32 - EX32A
                                Else
                                    EX33 = AUX_EXE3
                                End If
                            End If
                        End If
                    End If
                Else
                    EX32 = 0
                    EX32A = 0
                    EX33 = 0
                End If

                .Item("EX32").Total = EX32
                .Item("EX32A").Total = EX32A
                .Item("EX33").Total = EX33

                .Item("32").Exento = EX32
                .Item("32A").Exento = EX32A
                .Item("33").Exento = EX33

                .Item("32").Gravado = .Item("32").Total - .Item("32").Exento
                .Item("32A").Gravado = .Item("32A").Total - .Item("32A").Exento
                .Item("33").Gravado = .Item("33").Total - .Item("33").Exento
                

            End With

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs one finiquito calculation end to end on the shared concept collection. The steps are
    ''' day counters, perceptions, the proportional 20A and 30, concepts 32 to 33 with their
    ''' exemption split, bonuses, savings and vouchers, totals, the tax chosen by
    ''' gPARAMS02.ISPTProyectaPeriodo, deductions, provisions and final totals. LiqPrestamos goes
    ''' only to fnAplicaSaldoSyDeducciones. An exception that reaches this Try stops the remaining
    ''' steps.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, LiqPrestamos As Boolean)

        Try
            Dim C As CLS_CRYSTAL_B2B_fin = Me

            ' Day counters run first because the formulas below read DIASF, DINCAP, DAUS, DVAC and
            ' DVIG. The DVAC set here is later replaced by p_20A_VacacionesProporcion with 20A's
            ' day count.
            C.c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            C.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' SEPD is counted only for SEMANAL periods whose TipoNomina is not 6. Otherwise SEPD
            ' keeps its prior value for p_45_ValesDespensa_FIN, p_45A_ComplementoVales_FIN_ and
            ' the tax step.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString().Trim <> "6" Then
                C.c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

            C.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            C.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            
            'debe ir antes de p_10 hrs extra
            C.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
          
            C.p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            C.p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_10_HORAS_EXTRAS_FIN adds to PGR1 and EXEN, which the totals steps further down
            ' read.
            C.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            C.p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            C.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            C.p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            C.p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A_VacacionesProporcion must come before p_21_PRIMA_VACACIONAL_FIN_. It writes
            ' DVAC and may give concept 21 its Cap1 and Capturado, which decide how 21 is priced.
            C.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            C.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            C.p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            C.p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_30_AguinaldoProporcion sends its taxed part to PGR2, not PGR1, and reads the
            ' year's EX30 from mANUALES.
            C.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)

            C.p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' These formulas only set totals and day counts for 32, 32A, 32B and 33.
            ' c_EXENTOS_INDEMNIZACION_ must follow them to split 32, 32A and 33 under one shared
            ' limit.
            C.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            C.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            C.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            C.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Exentos Solo para los del Finíquito.
            C.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' This runs after p_40B_PREMIO_PUNTUALIDAD_A_FIN_, so the 40B amount it writes is not
            ' added to PGR1 a second time.
            C.p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' p_42_FondoAhorro must come before p_44 and p_44A, which both add concept 42 to their
            ' totals. p_44 assigns EX44 and p_44A adds to it, so their relative order is fixed
            ' too.
            C.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            C.p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            C.p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            C.p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' p_45_ValesDespensa_FIN uses DVIG, DNOM, SEPD and DPEND as the day counters left
            ' them, and d_53_VALES_DESPENSA_FIN later mirrors its Total.
            C.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            C.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            C.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            C.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            C.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' The totals steps run only after every perception formula above has added into PGR1
            ' and EXEN, and PGR1 must be complete before the tax step reads it.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            C.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            C.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Values 1 and 3 both run the monthly projection defined in this class, and 2 runs
            ' d_51_ISPT_Proyecta. Any other value runs no tax step at all.
            Select Case gPARAMS02.ISPTProyectaPeriodo
               
                Case 1
                    C.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    C.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    C.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                
            End Select

            C.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            C.d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            C.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            C.d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)


            C.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' d_56_CreditoInfonavit and d_66_SEGURO_VIVIENDA_FIN_ run only when DVIG is positive.
            ' d_66 additionally checks concept 56 on its own.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                C.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            C.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            C.d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '27-04-2017 CROC
            C.d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES) '27-04-2017 CROC
            C.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                C.d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            C.d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            C.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' c_PERC_PERCEPCIONES_ runs a second time here, after deductions and provisions, ahead
            ' of the final DEDU and payment steps.
            C.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            C.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Clearing C only drops the local reference to Me; the object itself is not affected.
            C = Nothing

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub


End Class
End Namespace
