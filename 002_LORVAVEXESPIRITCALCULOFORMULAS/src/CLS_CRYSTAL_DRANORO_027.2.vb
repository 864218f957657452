' Computes one worker's payroll concepts for a period: pending days, several captured or
' formula-based compensations, and overtime, holiday and rest-day pay split into exempt and
' taxable parts. Each public method reads and writes items of the shared mCONCEPTOS collection,
' keyed by concept code, and a captured Cap1 overrides the calculated value. Several methods add
' into the shared totals PGR1, PGR2 and EXEN, so each must run once per calculation. The overtime
' method groups time records by week and passes each week's hours to private helpers, which return
' arrays of amount, exempt, taxable and running exempt. A weekly exemption cap is used up by these
' concepts in a fixed order.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONSTANTES
Imports LORVAVEX.ESPIRIT.MOD_UTILS
Imports LORVAVEX.ESPIRIT.CLS_MENSAJES_GLOBALS
Imports LORVAVEX.ESPIRIT.GDatos

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO


    ''' <summary>
    ''' Sets concept 05 from a day count kept in DPEND. A captured DPEND is a number of days and is
    ''' multiplied by the daily wage. A captured 05 is used as an amount. Otherwise, for operation
    ''' "N", the days are counted from the worker's last entry date to the start of the current
    ''' period. Example: an entry six days before the period start with a daily wage of 300 gives
    ''' DPEND 6 and an amount of 1800.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals are cleared first, so a path that sets nothing (for example a
                ' captured DPEND with Cap1 of zero) leaves them at zero and not at an earlier
                ' result.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado = True Then
                    ' A captured DPEND blocks the 05 branch even when its Cap1 is zero, so a
                    ' captured 05 is then ignored.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    If Operacion.Trim = "N" Then
                        ' Counted only when nothing was paid last period and the last movement is
                        ' "A" or "R". The movement date must fall inside the previous period's
                        ' date range.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff with DayOfYear counts whole calendar days between the
                                ' two dates, and the result is floored at zero. The day count is
                                ' copied into 05.Cap1 so concept 05 shows its days next to its
                                ' amount.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento.Trim = "") Then
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If
                ' Concept 05 is always fully taxable, whichever branch set its total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' On an error, the message is shown and any totals already written stay as they are.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies a captured amount to concept 06 and marks all of it exempt. If nothing was captured,
    ''' the total already in the collection is kept and classified the same way.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies a captured amount to concept 07, adds its total to PGR1 and marks it fully taxable.
    ''' PGR1 uses +=, so calling this twice in one calculation counts the amount twice.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as concept 07, for concept 08. Its total is added into PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 08A as sixteen times a daily base, less what concept 31 already holds,
    ''' unless a value was captured. The result is added into PGR2 and is fully taxable. Inside the
    ''' inner With block, .Item refers to mCONCEPTOS and not to the worker.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("08A").Total = 0
                    ' Loads the worker's basic record before the concept is computed. Nothing else
                    ' in this method reads that data.
                    mTRABAJADOR.LoadKardexBasico()
                    If .Item("08A").Capturado Then
                        .Item("08A").Total = .Item("08A").Cap1
                    Else
                        ' The base is the UMA daily value when the concept's AplicaUma is "SI",
                        ' and the minimum wage otherwise. Example: a base of 100 gives 1600, and
                        ' with concept 31 at 1000 the result is 600.
                        Dim IdenUMA As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim MontoCCT = IdenUMA * 16
                        ' The amount is set only when concept 31 already has a non-zero total, so
                        ' 31 must be computed before this method runs. If 31 is larger than 1600
                        ' times the base, the result is negative.
                        If .Item("31").Total <> 0 Then .Item("08A").Total = MontoCCT - .Item("31").Total
                    End If
                    .Item("PGR2").Total += .Item("08A").Total
                    .Item("08A").Exento = 0
                    .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Distributes overtime, holiday, rest-day and fixed-overtime hours into concepts 10, 11, 17,
    ''' 18 and 10C, week by week. Each week has a money cap on exempt amounts, LimExDoble, which is
    ''' used up in order: doubles, holiday, rest day, fixed. Only 10, EX10 and 11 are cleared here.
    ''' The other concepts, and every Cap1, are added to.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim oConceptoHr As CLS_TIEMPoEXTRA = Nothing
                        Dim oConceptoHr_Changes As CLS_TIEMPoEXTRA
                        Dim oConceptoHr_Actual As CLS_TIEMPoEXTRA
                        Dim ExtrasSemanales As CLS_TIEMPoEXTRA_COLLECTION
                        Dim Semana As Integer
                        Dim nExentos As Double
                        Dim nGravados As Integer
                        Dim nsemana As Integer
                        Dim nAcumExDob As Double
                        Dim LimExDoble As Double
                        Dim SaldoNDescanso As Double
                        Dim i As Integer

                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        nAcumExDob = 0
                        ExtrasSemanales = New CLS_TIEMPoEXTRA_COLLECTION
                        i = 0
                        ' Adds up the records of each week into one CLS_TIEMPoEXTRA keyed by the
                        ' week number as text. A new aggregate starts only when the week differs
                        ' from the previous record's week, so only consecutive records of a week
                        ' are merged. Semana starts at zero, so a first record whose week is 0
                        ' goes to the lookup branch before any aggregate exists. After the loop, i
                        ' holds the number of records read.
                        For Each oConceptoHr_Actual In mCONCEPTOSHrs
                            i = i + 1
                            If oConceptoHr_Actual.Semana <> Semana Then
                                oConceptoHr_Changes = New CLS_TIEMPoEXTRA
                                oConceptoHr_Changes.ClaveConcepto = oConceptoHr_Actual.Semana.ToString()
                                ExtrasSemanales.Add(oConceptoHr_Changes)
                            Else
                                oConceptoHr_Changes = ExtrasSemanales.Item(oConceptoHr_Actual.Semana.ToString())
                            End If
                            With oConceptoHr_Changes
                                .DescansoActuales += oConceptoHr_Actual.DescansoActuales
                                .DescansoAnteriores += oConceptoHr_Actual.DescansoAnteriores
                                .DescansoTotal += oConceptoHr_Actual.DescansoTotal
                                .FestivoActual += oConceptoHr_Actual.FestivoActual
                                .FestivoAnteriores += oConceptoHr_Actual.FestivoAnteriores
                                .FestivoTotal += oConceptoHr_Actual.FestivoTotal
                                .HorasExtraActuales += oConceptoHr_Actual.HorasExtraActuales
                                .HorasExtraAnteriores += oConceptoHr_Actual.HorasExtraAnteriores
                                .HorasExtraTotales += oConceptoHr_Actual.HorasExtraTotales
                                .HorasExtra_fijas += oConceptoHr_Actual.HorasExtra_fijas
                                .ClavePeriodo = oConceptoHr_Actual.ClavePeriodo
                                .Semana = oConceptoHr_Actual.Semana
                                Semana = oConceptoHr_Actual.Semana

                            End With

                        Next

                        ' Semana is reset so that the first week in the second loop counts as a
                        ' change and clears the running exempt total nAcumExDob.
                        Semana = 0
                        ' The daily exemption base for the weekly cap follows concept 10's
                        ' Exento_UMA flag. It is UMA when that flag is set and the minimum wage
                        ' otherwise.
                        Dim ExDobleDiai As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim LimHrs As Integer
                        For Each oConceptoHr_Actual In ExtrasSemanales

                            ' The cap covers 10 days of the base when the period category starts
                            ' with "Q", and 5 days otherwise. Example: a base of 200 gives a
                            ' weekly cap of 1000 outside "Q".
                            LimHrs = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5) 'Limite de horas extrad dobles
                            LimExDoble = ExDobleDiai * LimHrs
                            If oConceptoHr_Actual.Semana <> Semana Then nAcumExDob = 0
                            ' nExentos receives the total record count from the grouping loop,
                            ' which is the same for every week.
                            nExentos = i 'Semana de la hora extra 
                            ' LimHrs now holds the hour threshold: up to 18 hours (or 9 outside
                            ' "Q") are paid double and the rest triple. Example: 12 hours outside
                            ' "Q" gives 9 double hours and 3 triple hours. Under "Q" the same 12
                            ' hours are all double.
                            LimHrs = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            nGravados = LimHrs
                            oConceptoHr_Actual.HorasExtraDobles += IIf(oConceptoHr_Actual.HorasExtraActuales >= nGravados, nGravados, oConceptoHr_Actual.HorasExtraActuales)
                            oConceptoHr_Actual.HorasExtraTriples += IIf(oConceptoHr_Actual.HorasExtraActuales >= nGravados, oConceptoHr_Actual.HorasExtraActuales - nGravados, 0)

                            'Horas Dobles
                            If oConceptoHr_Changes.IsSemanaTrunca = False Then

                                ' The helper returns the amount in element 0, exempt in 1, taxable
                                ' in 2 and running exempt in 3.
                                Dim ConceptoHoras_Dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, oConceptoHr_Actual.HorasExtraDobles, 0, nExentos, nAcumExDob, .Item("10").Exento_UMA)

                                .Item("10").Cap1 += oConceptoHr_Actual.HorasExtraDobles
                                .Item("10").Total += ConceptoHoras_Dobles(0)

                                nAcumExDob += ConceptoHoras_Dobles(3)
                                SaldoNDescanso = ConceptoHoras_Dobles(1)
                                ' When the exempt part reaches the remaining cap, only the cap is
                                ' exempt and the cap closes to zero, so later concepts this week
                                ' get no exemption. This branch does not add the taxable part to
                                ' PGR1.
                                If SaldoNDescanso >= LimExDoble Then
                                    .Item("EX10").Total += LimExDoble
                                    .Item("10").Exento += LimExDoble
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    LimExDoble = 0
                                Else
                                    ' Example: a daily wage of 400 and 9 double hours give 900, of
                                    ' which 450 is exempt and 450 taxable. Against a cap of 1000,
                                    ' 550 of the cap is left.
                                    .Item("EX10").Total += ConceptoHoras_Dobles(1)
                                    .Item("PGR1").Total += ConceptoHoras_Dobles(2)

                                    .Item("10").Exento += ConceptoHoras_Dobles(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    LimExDoble = LimExDoble - ConceptoHoras_Dobles(1)
                                    LimExDoble = IIf(LimExDoble <= 0, 0, LimExDoble)
                                End If

                                'Horas Triples
                                Dim ConceptoHoras_Triplex = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, oConceptoHr_Actual.HorasExtraTriples)
                                ' Triple hours are always fully taxable. Their amount goes to
                                ' concept 11 and to PGR1.
                                .Item("11").Cap1 += oConceptoHr_Actual.HorasExtraTriples
                                .Item("11").Total += ConceptoHoras_Triplex(0)
                                .Item("PGR1").Total += ConceptoHoras_Triplex(2)
                                .Item("11").Exento = 0

                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                'Festivo
                                Dim ConceptoFESTIVO = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, oConceptoHr_Actual.FestivoActual, 0, nExentos, nAcumExDob, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += oConceptoHr_Actual.FestivoActual
                                .Item("17").Total += ConceptoFESTIVO(0)
                                nAcumExDob += ConceptoFESTIVO(3)
                                SaldoNDescanso = ConceptoFESTIVO(1)
                                ' The second half of the condition catches any week with holiday
                                ' hours, a positive cap and a non-zero total. Such a week takes
                                ' the helper's full exempt figure, not clipped to the remaining
                                ' cap, and then closes the cap. The reducing branch below runs
                                ' only when that condition fails.
                                If SaldoNDescanso >= LimExDoble Or (LimExDoble > 0 And .Item("17").Total <> 0 And oConceptoHr_Actual.FestivoActual > 0) Then
                                    If LimExDoble > 0 Then
                                        .Item("EX17").Total += ConceptoFESTIVO(1)
                                        .Item("17").Exento += ConceptoFESTIVO(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        LimExDoble = 0
                                    Else
                                        ' With the cap already at zero, this branch adds nothing
                                        ' to the exempt figures and recomputes Gravado, so the
                                        ' whole holiday amount so far becomes taxable.
                                        If .Item("17").Total <> 0 And SaldoNDescanso > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            LimExDoble = 0
                                        End If
                                    End If
                                Else
                                    ' Reached when the exempt part is below the remaining cap and
                                    ' the wider condition above failed. The exempt part is booked
                                    ' and taken off the cap, which is floored at zero.
                                    If SaldoNDescanso <> 0 Then
                                        .Item("EX17").Total += SaldoNDescanso
                                        .Item("17").Exento += SaldoNDescanso
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        LimExDoble = LimExDoble - SaldoNDescanso
                                        LimExDoble = IIf(LimExDoble <= 0, 0, LimExDoble)
                                    Else
                                        If .Item("17").Total <> 0 And SaldoNDescanso > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            LimExDoble = 0
                                        End If
                                    End If
                                End If
                                'DESCANSO6
                                Dim ConceptoDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, oConceptoHr_Actual.DescansoActuales, 0, nExentos, nAcumExDob, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += oConceptoHr_Actual.DescansoActuales
                                .Item("18").Total += ConceptoDescanso(0)
                                nAcumExDob += ConceptoDescanso(3)
                                SaldoNDescanso = ConceptoDescanso(1)

                                If SaldoNDescanso >= LimExDoble And LimExDoble > 0 Then
                                    .Item("EX18").Total += LimExDoble
                                    .Item("18").Exento += LimExDoble
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    LimExDoble = 0
                                Else

                                    If SaldoNDescanso > 0 And LimExDoble > 0 And SaldoNDescanso < LimExDoble Then
                                        .Item("EX18").Total += ConceptoDescanso(1)
                                        .Item("18").Exento += ConceptoDescanso(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        LimExDoble = LimExDoble - ConceptoDescanso(1)
                                        LimExDoble = IIf(LimExDoble <= 0, 0, LimExDoble)
                                    Else

                                        ' Runs when the cap is zero or the exempt part is zero.
                                        ' Gravado is recomputed without any new exemption, and the
                                        ' cap stays closed.
                                        If .Item("18").Total <> 0 And SaldoNDescanso >= 0 Then
                                            .Item("EX18").Total += 0
                                            .Item("18").Exento += 0
                                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                            LimExDoble = 0
                                        End If
                                    End If
                                End If

                                'Horas Extra Fijas
                                Dim ConceptoHoras_ExtraF = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, oConceptoHr_Actual.HorasExtra_fijas, 0, nExentos, nAcumExDob, .Item("10C").Exento_UMA)

                                .Item("10C").Cap1 += oConceptoHr_Actual.HorasExtra_fijas
                                .Item("10C").Total += ConceptoHoras_ExtraF(0)
                                nAcumExDob += ConceptoHoras_ExtraF(1)
                                SaldoNDescanso = ConceptoHoras_ExtraF(1)

                                If SaldoNDescanso >= LimExDoble And LimExDoble > 0 Then
                                    .Item("EX10").Total += LimExDoble
                                    .Item("10C").Exento += LimExDoble
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    LimExDoble = 0
                                Else

                                    If SaldoNDescanso > 0 And LimExDoble > 0 And SaldoNDescanso < LimExDoble Then
                                        .Item("EX10").Total += ConceptoHoras_ExtraF(1)
                                        .Item("10C").Exento += ConceptoHoras_ExtraF(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        LimExDoble = LimExDoble - ConceptoHoras_ExtraF(1)
                                        LimExDoble = IIf(LimExDoble <= 0, 0, LimExDoble)
                                    Else

                                        If .Item("10C").Total <> 0 And SaldoNDescanso >= 0 Then
                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0
                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            LimExDoble = 0
                                        End If
                                    End If
                                End If
                                ' Records the week just processed so the next aggregate resets
                                ' nAcumExDob when its week differs.
                                Semana = oConceptoHr_Actual.Semana
                            End If
                        Next oConceptoHr_Actual
                        ' The three exempt totals are added into EXEN after all weeks are done.
                        ' Concept 10C's exemption reaches EXEN through EX10.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns triple-hour pay as an array of four elements. Element 0 is the hourly rate (daily
    ''' wage divided by 8) times 3 times the hours, and element 2 repeats it as taxable. Elements 1
    ''' and 3 stay zero. Example: a daily wage of 400 and 3 hours give 450. If an error is caught, a
    ''' message is shown and Nothing is returned, so the caller's indexing then fails into the
    ''' caller's own handler.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            Dim Salida(3) As Double
            With mTRABAJADOR
                If Horas > 0 Then
                    Salida(0) = (.SueldoDiario / 8) * 3 * Horas
                    Salida(2) = Salida(0)
                    Salida(2) = Salida(0)
                End If
                Return Salida
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Returns double-hour pay as five elements: amount, exempt, taxable and running exempt in
    ''' elements 0 to 3, with element 4 unused. With no hours, all elements are zero. The cap is the
    ''' daily base times 10 under "Q" and times 5 otherwise, the same as the caller's weekly limit.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim Salida(4) As Double
            Dim IdenUMA As Double
            Dim TopeExento As Double
            With mPERIODO
                With mTRABAJADOR
                    If Horas > 0 Then
                        IdenUMA = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim LimHrs As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5) 'Limite de horas extrad dobles
                        TopeExento = IdenUMA * LimHrs
                        Salida(0) = ((.SueldoDiario / 8) * 2) * Horas
                        ' At or below the minimum wage, the whole amount is exempt before the
                        ' running check, and element 2 stays zero.
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Salida(1) = Salida(0)
                            Salida(3) = Salida(0)
                        Else
                            ' Above the minimum wage, half the amount is exempt up to the cap.
                            ' Example: an amount of 900 gives 450 exempt and 450 taxable under a
                            ' cap of 1000.
                            If (Salida(0) / 2) <= TopeExento Then
                                Salida(1) = (Salida(0) / 2)
                                Salida(2) = (Salida(0) / 2)
                                Salida(3) = (Salida(0) / 2)
                            Else
                                Salida(1) = TopeExento
                                Salida(2) = Salida(0) - TopeExento
                                Salida(3) = TopeExento
                            End If
                        End If
                        ' Keeps the exemption for the week within the cap, given what is already
                        ' used (AcumEx). Example: a cap of 1000, AcumEx of 800 and 450 new give
                        ' 200 exempt, 700 taxable, and a running figure of 1000.
                        If AcumEx + Salida(3) > TopeExento Then
                            Salida(1) = TopeExento - AcumEx
                            If Salida(1) < 0 Then Salida(1) = 0
                            Salida(2) = Salida(0) - Salida(1)
                            Salida(3) = TopeExento
                        Else
                            Salida(3) = AcumEx + Salida(3)
                        End If
                    End If
                    Return Salida
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns fixed-overtime pay in the same array layout as the double-hour helper. The hourly
    ''' rate divides the daily wage by 7, and the cap is always five times the daily base, whatever
    ''' the period category. AcumEx is not read, so element 3 is only this call's exempt part.
    ''' Example: a daily wage of 350 and 2 hours give 200, of which 100 is exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim Salida(4) As Double
            Dim IdenUMA As Double
            Dim TopeExento As Double
            With mPERIODO
                With mTRABAJADOR
                    If Horas > 0 Then
                        IdenUMA = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        TopeExento = IdenUMA * 5
                        Salida(0) = ((.SueldoDiario / 7) * 2) * Horas
                        ' At or below the minimum wage the whole amount is exempt. Otherwise half
                        ' is exempt, limited by the cap, and the rest is taxable.
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Salida(1) = Salida(0)
                            Salida(3) = Salida(0)
                        Else
                            If (Salida(0) / 2) <= TopeExento Then
                                Salida(1) = (Salida(0) / 2)
                                Salida(2) = (Salida(0) / 2)
                                Salida(3) = (Salida(0) / 2)
                            Else
                                Salida(1) = TopeExento
                                Salida(2) = Salida(0) - TopeExento
                                Salida(3) = TopeExento
                            End If
                        End If

                    End If
                    Return Salida
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function


End Class
