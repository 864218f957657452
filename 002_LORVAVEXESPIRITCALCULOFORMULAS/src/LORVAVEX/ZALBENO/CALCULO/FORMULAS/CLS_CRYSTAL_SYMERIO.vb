' Computes payroll concepts for one worker and period by writing Total, Cap1, Exento and Gravado
' into the shared concept collection, which is keyed by short codes, and adding taxable pay to
' running totals such as PGR1 (PGR2 for 08A). Most p_ methods use a captured Cap1 as the amount
' when the concept is flagged Capturado; pending days and the 08A compensation derive an amount
' otherwise. The overtime method groups time records by week and splits hours into double and
' triple. It then calls private helpers that return an array whose first four slots hold gross,
' exempt, taxable and running exempt, measured against a cap built from the minimum wage. Every p_
' method catches its own exceptions, shows a message box and returns Nothing, so a failure can
' leave the collection partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MODULO_NOMINAS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_SYMERIO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Writes pending days into DPEND and pays them through concept 05 at the daily wage. A
    ''' captured nonzero Cap1 takes priority. Otherwise days are counted only for a worker with no
    ''' prior-period pay whose last movement was A or R and fell inside the prior period. Example: a
    ''' movement six days before this period starts gives 6, and at a daily wage of 300 concept 05
    ''' gets 1800.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim ConcpetosCollection As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' DPEND is zeroed first so that a skipped branch leaves 0 days rather than an earlier
            ' count.
            ConcpetosCollection("DPEND").Total = 0

            If ConcpetosCollection("DPEND").Capturado Then
                If ConcpetosCollection("DPEND").Cap1 <> 0 Then
                    ConcpetosCollection("DPEND").Total = ConcpetosCollection("DPEND").Cap1
                    ConcpetosCollection("05").Cap1 = ConcpetosCollection("DPEND").Total
                    ConcpetosCollection("05").Total = ConcpetosCollection("DPEND").Total * _
                                                      mTRABAJADOR.SueldoDiario
                End If
            Else
                If mTRABAJADOR.PercPeriodoAnt = 0 And _
                       (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                        mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                        ' DateDiff by DayOfYear counts whole days from the movement to the period
                        ' start; a result below zero is clamped to 0 by the next check.
                        ConcpetosCollection("DPEND").Total = DateDiff(DateInterval.DayOfYear, _
                                                                      mTRABAJADOR.FechaUltimoMov, _
                                                                      mPERIODO.FechaInicial)
                        If ConcpetosCollection("DPEND").Total < 0 Then
                            ConcpetosCollection("DPEND").Total = 0
                        End If

                        ConcpetosCollection("05").Cap1 = ConcpetosCollection("DPEND").Total
                        ConcpetosCollection("05").Total = ConcpetosCollection("DPEND").Total * _
                                                      mTRABAJADOR.SueldoDiario

                    End If
                End If
            End If

            ' Concept 05 is fully taxable, and its total joins PGR1 whether it was set above or
            ' already held a value.
            ConcpetosCollection("PGR1").Total = ConcpetosCollection("PGR1").Total + _
                                                  ConcpetosCollection("05").Total
            ConcpetosCollection("05").Exento = 0
            ConcpetosCollection("05").Gravado = ConcpetosCollection("05").Total - _
                                                ConcpetosCollection("05").Exento

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the captured amount when flagged and marks all of it exempt; unlike 07, 08 and 10A it
    ''' adds nothing to PGR1.
    ''' </summary>
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim ConcpetosCollection As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If ConcpetosCollection("06").Capturado Then
                ConcpetosCollection("06").Total = ConcpetosCollection("06").Cap1
            End If
            ConcpetosCollection("06").Exento = ConcpetosCollection("06").Total
            ConcpetosCollection("06").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 becomes the total; otherwise the existing total is kept. Either way it is
    ''' added to PGR1 and treated as fully taxable.
    ''' </summary>
    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim ConcpetosCollection As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If ConcpetosCollection("07").Capturado Then
                ConcpetosCollection("07").Total = ConcpetosCollection("07").Cap1
            End If

            ConcpetosCollection("PGR1").Total = ConcpetosCollection("PGR1").Total + _
                                                ConcpetosCollection("07").Total

            ConcpetosCollection("07").Exento = 0
            ConcpetosCollection("07").Gravado = ConcpetosCollection("07").Total - _
                                                ConcpetosCollection("07").Exento
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same pattern as p_07 for concept 08: the captured Cap1 or the existing total goes into PGR1,
    ''' all of it taxable.
    ''' </summary>
    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim ConcpetosCollection As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If ConcpetosCollection("08").Capturado Then
                ConcpetosCollection("08").Total = ConcpetosCollection("08").Cap1
            End If

            ConcpetosCollection("PGR1").Total = ConcpetosCollection("PGR1").Total + _
                                                ConcpetosCollection("08").Total

            ConcpetosCollection("08").Exento = 0
            ConcpetosCollection("08").Gravado = ConcpetosCollection("08").Total - _
                                                ConcpetosCollection("08").Exento
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Without a captured amount, tops concept 31 up to sixteen days of the zone minimum wage.
    ''' Example: a minimum of 200 gives 3200; if 31 holds 2500, 08A becomes 700. A zero 31, or one
    ''' at or above the floor, leaves 08A at 0. It reads the current total of 31, so 31 must be
    ''' computed first, and the result goes into PGR2 rather than PGR1.
    ''' </summary>
    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim ConcpetosCollection As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR
            Dim SalarioMin1, Salario16Dias As Double

            ConcpetosCollection("08A").Total = 0

            Trabajador.LoadKardexBasico()

            If ConcpetosCollection("08A").Capturado Then
                ConcpetosCollection("08A").Total = ConcpetosCollection("08A").Cap1
            Else
                SalarioMin1 = gPARAMS02.SalarioMinimoZona
                Salario16Dias = SalarioMin1 * 16
                If ConcpetosCollection("31").Total <> 0 And ConcpetosCollection("31").Total < Salario16Dias Then
                    ConcpetosCollection("08A").Total = Salario16Dias - ConcpetosCollection("31").Total
                End If


            End If

            ConcpetosCollection("PGR2").Total = ConcpetosCollection("PGR2").Total + ConcpetosCollection("08A").Total

            ConcpetosCollection("08A").Exento = 0
            ConcpetosCollection("08A").Gravado = ConcpetosCollection("08A").Total - ConcpetosCollection("08A").Exento

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices overtime, holiday and rest-day work from the time records, week by week. Each week
    ''' gets an exempt budget nExentos. Double hours, holidays and rest days draw on that budget in
    ''' that order. Triple hours are fully taxable, and fixed hours are limited only by their
    ''' helper's own cap.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_( _
                                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' A missing time collection leaves every concept untouched, including the resets below.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim cHRS_ACUMULADAS As CLS_TIEMPoEXTRA
            Dim ConcpetosCollection As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR
            Dim nExentos As Double, SalarioMin As Double, ExentoSemanal As Double, MontoAnterior As Double, ExentoDoble As Integer, ExentoTriple As Integer
            Dim RetExento As Double, RetSubsidio As Double, ExeActual As Integer, AcumEx As Double
            Dim SemanaActual As Integer, SubsidioAnterior As Double, DiasSubAnterior As Double, DiasSubActual As Double, SubsidioActual As Double, ExentosDet As Double()
            Dim BajoTope As Double, AlTope As Double, BajoTopeAnt As Double, AlTopeAnt As Double, TraF As Double()
            Dim SemanaAnt As Integer, Horas() As Double
            Dim cHRs As CLS_TIEMPoEXTRA

            ' Only these three totals are cleared; 17, 18, 10C, EX17, EX18, EXEN, the Cap1 fields
            ' and the Exento fields keep adding onto whatever they already hold.
            ConcpetosCollection("10").Total = 0
            ConcpetosCollection("EX10").Total = 0
            ConcpetosCollection("11").Total = 0
            AcumEx = 0

            ' Consecutive records of the same week are merged into one accumulator keyed by the
            ' week number as a string. A week that reappears after a different week starts a fresh
            ' accumulator. ExeActual ends as the count of input records, not of weeks.
            Dim cHRS_SEMANAS As New CLS_TIEMPoEXTRA_COLLECTION
            ExeActual = 0
            For Each cHRs In mCONCEPTOSHrs
                ExeActual = ExeActual + 1
                If cHRs.Semana <> SemanaAnt Then
                    cHRS_ACUMULADAS = New CLS_TIEMPoEXTRA
                    cHRS_ACUMULADAS.ClaveConcepto = cHRs.Semana.ToString
                Else
                    cHRS_ACUMULADAS = cHRS_SEMANAS(cHRs.Semana.ToString)
                End If

                cHRS_ACUMULADAS.DescansoActuales = cHRS_ACUMULADAS.DescansoActuales + cHRs.DescansoActuales
                cHRS_ACUMULADAS.DescansoAnteriores = cHRS_ACUMULADAS.DescansoAnteriores + cHRs.DescansoAnteriores
                cHRS_ACUMULADAS.DescansoTotal = cHRS_ACUMULADAS.DescansoTotal + cHRs.DescansoTotal
                cHRS_ACUMULADAS.FestivoActual = cHRS_ACUMULADAS.FestivoActual + cHRs.FestivoActual
                cHRS_ACUMULADAS.FestivoAnteriores = cHRS_ACUMULADAS.FestivoAnteriores + cHRs.FestivoAnteriores
                cHRS_ACUMULADAS.FestivoTotal = cHRS_ACUMULADAS.FestivoTotal + cHRs.FestivoTotal
                cHRS_ACUMULADAS.HorasExtraActuales = cHRS_ACUMULADAS.HorasExtraActuales + cHRs.HorasExtraActuales
                cHRS_ACUMULADAS.HorasExtraAnteriores = cHRS_ACUMULADAS.HorasExtraAnteriores + cHRs.HorasExtraAnteriores
                cHRS_ACUMULADAS.HorasExtraTotales = cHRS_ACUMULADAS.HorasExtraTotales + cHRs.HorasExtraTotales
                cHRS_ACUMULADAS.HorasExtra_fijas = cHRS_ACUMULADAS.HorasExtra_fijas + cHRs.HorasExtra_fijas
                cHRS_ACUMULADAS.ClavePeriodo = cHRs.ClavePeriodo
                cHRS_ACUMULADAS.Semana = cHRs.Semana

                cHRS_SEMANAS.Add(cHRS_ACUMULADAS)
                SemanaAnt = cHRs.Semana
            Next

            ' SemanaAnt is reused in the pricing loop to detect week changes, which reset the
            ' running exempt AcumEx.
            SemanaAnt = 0

            ' The minimum wage is fetched once here for the budget; each helper fetches it again
            ' for its own cap.
            SalarioMin = GetSalarioMinimo_(Trabajador, Periodo)

            For Each cHRs In cHRS_SEMANAS
                ' The budget is rebuilt for every accumulator: a minimum of 200 gives 1000, or
                ' 2000 when the category starts with Q.
                ExentoDoble = IIf(Mid(Periodo.Categoria, 1, 1) = "Q", 10, 5)
                nExentos = SalarioMin * ExentoDoble

                ' AcumEx restarts at 0 whenever this week differs from the last priced week.
                If cHRs.Semana <> SemanaAnt Then AcumEx = 0
                ' The record count is passed to the helpers as their nExentos argument. The
                ' rest-day helper multiplies its cap by it, the holiday helper overwrites it, and
                ' the hour helpers do not read it.
                ExentoSemanal = ExeActual
                ' Hours up to this threshold (9, or 18 for Q) are paid double and the excess
                ' triple. For example, 12 hours in a non-Q period split into 9 double and 3
                ' triple.
                ExentoTriple = IIf(Mid(Periodo.Categoria, 1, 1) = "Q", 18, 9)

                'horas extras dobles actuales
                cHRs.HorasExtraDobles += IIf(cHRs.HorasExtraActuales >= ExentoTriple, ExentoTriple, cHRs.HorasExtraActuales)
                cHRs.HorasExtraTriples += IIf(cHRs.HorasExtraActuales >= ExentoTriple, cHRs.HorasExtraActuales - ExentoTriple, 0)

                ' When IsSemanaTrunca is set on cHRS_ACUMULADAS, the week contributes nothing and
                ' SemanaAnt is not advanced.
                If Not cHRS_ACUMULADAS.IsSemanaTrunca Then 'si no es semana trunca
                    '************************************************************************

                    'Se calculan las horas extrar dobles
                    Horas = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, _
                           cHRs.HorasExtraDobles, 0, ExentoSemanal, AcumEx)
                    ' Cap1 collects the hours, and Total collects the gross pay from slot 0 of the
                    ' helper's result.
                    With ConcpetosCollection("10")
                        .Cap1 = .Cap1 + cHRs.HorasExtraDobles
                        .Total = .Total + Horas(0)
                    End With
                    ' Slot 3 is added so that the later helpers see how much exemption the week
                    ' has already used.
                    AcumEx = AcumEx + Horas(3)

                    RetExento = Horas(1)

                    ' When the helper's exempt part meets or exceeds what is left of the budget,
                    ' only the remaining budget is exempted and the budget is spent; this branch
                    ' adds nothing to PGR1.
                    If RetExento >= nExentos Then  'si el exento es mayor o aual nExentos
                        With ConcpetosCollection("EX10")
                            .Total = .Total + nExentos

                        End With
                        With ConcpetosCollection("10")
                            .Exento = .Exento + nExentos
                        End With
                        ConcpetosCollection("10").Gravado = ConcpetosCollection("10").Total - ConcpetosCollection("10").Exento
                        nExentos = 0
                    Else
                        ' Otherwise the full exempt part is taken, the taxable part joins PGR1,
                        ' and the budget shrinks by the exempt amount, never below 0. Example: a
                        ' budget of 1000 and an exempt part of 300 leave 700 for holidays and rest
                        ' days.
                        With ConcpetosCollection("EX10")
                            .Total = .Total + Horas(1)
                        End With
                        With ConcpetosCollection("PGR1")
                            .Total = .Total + Horas(2)
                        End With
                        With ConcpetosCollection("10")
                            .Exento = .Exento + Horas(1)
                        End With
                        ConcpetosCollection("10").Gravado = ConcpetosCollection("10").Total - ConcpetosCollection("10").Exento
                        nExentos = nExentos - Horas(1)
                        nExentos = IIf(nExentos <= 0, 0, nExentos)
                    End If
                    '************************************************************************
                    'Movimos las horas extras triples
                    Horas = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, cHRs.HorasExtraTriples)
                    ' Triple hours carry no exemption, so their whole gross pay goes to 11 and to
                    ' PGR1.
                    With ConcpetosCollection("11")
                        .Cap1 = .Cap1 + cHRs.HorasExtraTriples
                        .Total = .Total + Horas(0)
                    End With
                    With ConcpetosCollection("PGR1")
                        .Total = .Total + Horas(2)
                    End With
                    ConcpetosCollection("11").Exento = 0
                    ConcpetosCollection("11").Gravado = ConcpetosCollection("11").Total - ConcpetosCollection("11").Exento
                    '************************************************************************
                    'Movimos los días festivos
                    Horas = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, _
                           cHRs.FestivoActual, 0, ExentoSemanal, AcumEx)
                    ' Holiday days draw on the same budget, while the holiday helper sizes its own
                    ' cap from the number of days.
                    With ConcpetosCollection("17") 'festivo
                        .Cap1 = .Cap1 + cHRs.FestivoActual
                        .Total = .Total + Horas(0)
                    End With
                    AcumEx = AcumEx + Horas(3)
                    'Checamos si fue exento todo el festivo
                    RetExento = Horas(1)
                    If RetExento >= nExentos Then  'si el exento es mayor o aual nExentos

                        ' With budget left, the remaining budget is exempted and then spent.
                        If nExentos > 0 Then
                            With ConcpetosCollection("EX17") 'exentos festivo
                                .Total = .Total + nExentos
                            End With
                            With ConcpetosCollection("17") 'festivo
                                .Exento = .Exento + nExentos
                            End With
                            ConcpetosCollection("17").Gravado = ConcpetosCollection("17").Total - _
                                                             ConcpetosCollection("17").Exento
                            nExentos = 0
                        ElseIf ConcpetosCollection("17").Total <> 0 And RetExento > 0 Then
                            ' Reached when the budget is already 0 but holiday pay exists and the
                            ' helper reported an exempt part: a token 0.01 is recorded as exempt.
                            With ConcpetosCollection("EX17") 'exentos festivo
                                .Total = .Total + 0.01
                            End With
                            With ConcpetosCollection("17") 'festivo
                                .Exento = .Exento + 0.01
                            End With
                            ConcpetosCollection("17").Gravado = ConcpetosCollection("17").Total - _
                                                             ConcpetosCollection("17").Exento
                            nExentos = 0
                        End If
                    Else
                        ' When the exempt part fits inside the budget, all of it is exempted and
                        ' deducted from the budget.
                        If RetExento <> 0 Then

                            With ConcpetosCollection("EX17") 'exentos festivo
                                .Total = .Total + RetExento
                            End With
                            With ConcpetosCollection("17") 'festivo
                                .Exento = .Exento + RetExento
                            End With
                            ConcpetosCollection("17").Gravado = ConcpetosCollection("17").Total - _
                                                             ConcpetosCollection("17").Exento
                            nExentos = nExentos - RetExento
                            nExentos = IIf(nExentos <= 0, 0, nExentos)
                        ElseIf ConcpetosCollection("17").Total <> 0 And RetExento > 0 Then
                            With ConcpetosCollection("EX17") 'exentos festivo
                                .Total = .Total + 0.01
                            End With
                            With ConcpetosCollection("17") 'festivo
                                .Exento = .Exento + 0.01
                            End With
                            ConcpetosCollection("17").Gravado = ConcpetosCollection("17").Total - _
                                                             ConcpetosCollection("17").Exento
                            nExentos = 0
                        End If
                    End If

                    '************************************************************************
                    'Movimos el descanso
                    Horas = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, _
                          cHRs.DescansoActuales, 0, ExentoSemanal, AcumEx)
                    ' Rest days follow the double-hours rules: the exemption is limited to the
                    ' remaining budget when the budget is short; otherwise the exempt part is
                    ' taken and the taxable part is added to PGR1.
                    With ConcpetosCollection("18") 'descanso
                        .Cap1 = .Cap1 + cHRs.DescansoActuales
                        .Total = .Total + Horas(0)
                    End With
                    AcumEx = AcumEx + Horas(3)
                    'Checamos si fue exento todo el descanso
                    RetExento = Horas(1)
                    If RetExento >= nExentos Then  'si el exento es mayor o aual nExentos

                        With ConcpetosCollection("EX18") 'exentos descanso
                            .Total = .Total + nExentos
                        End With
                        With ConcpetosCollection("18") 'descanso
                            .Exento = .Exento + nExentos
                        End With
                        ConcpetosCollection("18").Gravado = ConcpetosCollection("18").Total - _
                                                         ConcpetosCollection("18").Exento
                        nExentos = 0
                    Else
                        With ConcpetosCollection("EX18")
                            .Total = .Total + Horas(1)
                        End With
                        With ConcpetosCollection("PGR1")
                            .Total = .Total + Horas(2)
                        End With
                        With ConcpetosCollection("18")
                            .Exento = .Exento + Horas(1)
                        End With
                        ConcpetosCollection("18").Gravado = ConcpetosCollection("18").Total - _
                                                         ConcpetosCollection("18").Exento
                        nExentos = nExentos - Horas(1)
                        nExentos = IIf(nExentos <= 0, 0, nExentos)
                    End If

                    ' Fixed overtime is priced against its own cap. Its exempt part goes to EX10
                    ' and 10C without reducing the weekly budget, and its taxable part goes to
                    ' PGR1.
                    Horas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, _
                 cHRs.HorasExtra_fijas, 0, ExentoSemanal, AcumEx)
                    With ConcpetosCollection("10C")
                        .Cap1 = .Cap1 + cHRs.HorasExtra_fijas
                        .Total = .Total + Horas(0)
                    End With

                    With ConcpetosCollection("EX10")
                        .Total = .Total + Horas(1)
                    End With
                    With ConcpetosCollection("PGR1")
                        .Total = .Total + Horas(2)
                    End With
                    With ConcpetosCollection("10C")
                        .Exento = .Exento + Horas(1)
                    End With
                    ConcpetosCollection("10C").Gravado = ConcpetosCollection("10C").Total - _
                                                        ConcpetosCollection("10C").Exento


                    AcumEx = AcumEx + Horas(3)
                    '************************************************************************

                    SemanaAnt = cHRs.Semana

                End If

            Next

            ' The exempt totals of 10, 17 and 18 are rolled into EXEN, which is added to and never
            ' reset here.
            With ConcpetosCollection("EXEN")
                .Total = .Total + ConcpetosCollection("EX10").Total
            End With
            With ConcpetosCollection("EXEN")
                .Total = .Total + ConcpetosCollection("EX17").Total
            End With
            With ConcpetosCollection("EXEN")
                .Total = .Total + ConcpetosCollection("EX18").Total
            End With




        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices triple hours at the hourly wage (daily wage over 8) times 3, all of it taxable.
    ''' Example: a daily wage of 400 and 3 hours give 50 × 3 × 3 = 450 in slots 0 and 2, while slot
    ''' 1 stays 0. Zero or negative hours return all zeros. After an exception the message is shown
    ''' and Nothing is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()


        Dim HRS(3) As Double

        Try
            Dim Trabajador = mTRABAJADOR

            If Horas > 0 Then

                HRS(0) = Trabajador.SueldoDiario / 8 * 3 * Horas

                HRS(2) = HRS(0)
                HRS(2) = HRS(0)

            End If

            Return HRS

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices double hours at twice the hourly wage (daily wage over 8) and splits exempt from
    ''' taxable against a cap of five minimum wages, or ten for Q categories. Slots: 0 gross, 1
    ''' exempt, 2 taxable, 3 running exempt. Example: a minimum of 200 gives a non-Q cap of 1000; a
    ''' daily wage of 400 and 6 hours give a gross of 600, of which 300 is exempt and 300 taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, _
                                       ByVal MontoAnterior As Double, _
                                       ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()

        Dim HRS(4) As Double

        Try
            Dim Trabajador = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim SalarioMin As Double, nDias As Double, Tope As Double

            If Horas > 0 Then
                SalarioMin = GetSalarioMinimo_(Trabajador, Periodo)
                nDias = IIf(Mid(Periodo.Categoria, 1, 1) = "Q", 10, 5)
                Tope = SalarioMin * nDias
                HRS(0) = Trabajador.SueldoDiario / 8 * 2 * Horas

                ' A worker earning at most the minimum wage gets the whole amount exempt, with
                ' slot 2 left at 0.
                If Trabajador.SueldoDiario <= SalarioMin Then
                    HRS(1) = HRS(0)
                    HRS(3) = HRS(0)
                Else

                    ' Above the minimum, half the gross is exempt up to the cap, and the rest is
                    ' taxable.
                    If HRS(0) / 2 <= Tope Then
                        HRS(1) = HRS(0) / 2
                        HRS(2) = HRS(0) / 2
                        HRS(3) = HRS(0) / 2
                    Else
                        HRS(1) = Tope
                        HRS(2) = HRS(0) - Tope
                        HRS(3) = Tope
                    End If

                End If

                ' The exempt part is cut to whatever remains of Tope after AcumEx, never below 0.
                ' Example: AcumEx 400 and exempt 150 give 100. HRS(2) takes the rest of the gross.
                If AcumEx + HRS(3) > Tope Then
                    HRS(1) = Tope - AcumEx
                    If HRS(1) < 0 Then HRS(1) = 0
                    HRS(2) = HRS(0) - HRS(1)

                    HRS(3) = Tope

                Else
                    ' Within the cap, slot 3 becomes the new running exempt total for the caller.
                    HRS(3) = AcumEx + HRS(3)
                End If


            End If

            Return HRS

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same split as the double-hours helper, but the hourly rate is the daily wage over 7 and the
    ''' cap is always five minimum wages. Example: a daily wage of 350 and 2 hours give 350 / 7 × 2
    ''' × 2 = 200 gross; above the minimum, 100 of it is exempt when that fits within the cap.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, _
                                        ByVal MontoAnterior As Double, _
                                        ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()

        Dim HRS(4) As Double

        Try
            Dim Trabajador = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim SalarioMin As Double, Tope As Double

            If Horas > 0 Then
                SalarioMin = GetSalarioMinimo_(Trabajador, Periodo)
                Tope = SalarioMin * 5
                HRS(0) = Trabajador.SueldoDiario / 7 * 2 * Horas

                If Trabajador.SueldoDiario <= SalarioMin Then
                    HRS(1) = HRS(0)
                    HRS(3) = HRS(0)
                Else

                    If HRS(0) / 2 <= Tope Then
                        HRS(1) = HRS(0) / 2
                        HRS(2) = HRS(0) / 2
                        HRS(3) = HRS(0) / 2
                    Else
                        HRS(1) = Tope
                        HRS(2) = HRS(0) - Tope
                        HRS(3) = Tope
                    End If

                End If

                ' Exemption already accumulated in the week reduces what this amount may exempt,
                ' and once the cap is reached, slot 3 reports the cap itself.
                If AcumEx + HRS(3) > Tope Then
                    HRS(1) = Tope - AcumEx
                    If HRS(1) < 0 Then HRS(1) = 0
                    HRS(2) = HRS(0) - HRS(1)

                    HRS(3) = Tope

                Else
                    HRS(3) = AcumEx + HRS(3)
                End If

            End If

            Return HRS

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rest-day pay is twice the daily wage per day, with a cap of five minimum wages times
    ''' nExentos, which the caller fills with its record count. Example: a minimum of 200 and 3
    ''' records give a cap of 3000; a daily wage of 400 and 1 day give 800 gross, split into 400
    ''' exempt and 400 taxable. An nExentos of 0 makes the cap 0, so nothing ends up exempt.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                                        ByVal MontoAnterior As Double, _
                                        ByVal nExentos As Double, ByVal AcumEx As Double) As Double()

        Dim HRS(4) As Double

        Try
            Dim Trabajador = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim SalarioMin As Double, Tope As Double

            If Dias > 0 Then
                SalarioMin = GetSalarioMinimo_(Trabajador, Periodo)
                Tope = SalarioMin * 5 * nExentos
                HRS(0) = Trabajador.SueldoDiario * 2 * Dias

                If Trabajador.SueldoDiario <= SalarioMin Then
                    HRS(1) = HRS(0)
                    HRS(3) = HRS(0)
                Else

                    If HRS(0) / 2 <= Tope Then
                        HRS(1) = HRS(0) / 2
                        HRS(2) = HRS(0) / 2
                        HRS(3) = HRS(0) / 2
                    Else
                        HRS(1) = Tope
                        HRS(2) = HRS(0) - Tope
                        HRS(3) = Tope
                    End If

                End If

                If AcumEx + HRS(3) > Tope Then
                    HRS(1) = Tope - AcumEx
                    If HRS(1) < 0 Then HRS(1) = 0
                    HRS(2) = HRS(0) - HRS(1)

                    HRS(3) = Tope

                Else
                    HRS(3) = AcumEx + HRS(3)

                End If

            End If

            Return HRS

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Holiday pay is twice the daily wage per day. The incoming nExentos is replaced by the number
    ''' of days rounded up, so the cap is five minimum wages per started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                                       ByVal MontoAnterior As Double, _
                                       ByVal nExentos As Double, ByVal AcumEx As Double) As Double()

        Dim HRS(4) As Double

        Try
            Dim Trabajador = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim SalarioMin As Double, Tope As Double

            If Dias > 0 Then
                SalarioMin = GetSalarioMinimo_(Trabajador, Periodo)
                ' Fix truncates toward zero and Dias is positive here, so this is a ceiling: 1.5
                ' days give 2, and 2 days stay 2. Example: a minimum of 200 and 1.5 days give a
                ' cap of 2000.
                nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))

                Tope = SalarioMin * 5 * nExentos
                HRS(0) = Trabajador.SueldoDiario * 2 * Dias

                If Trabajador.SueldoDiario <= SalarioMin Then
                    HRS(1) = HRS(0)
                    HRS(3) = HRS(0)
                Else

                    If HRS(0) / 2 <= Tope Then
                        HRS(1) = HRS(0) / 2
                        HRS(2) = HRS(0) / 2
                        HRS(3) = HRS(0) / 2
                    Else
                        HRS(1) = Tope
                        HRS(2) = HRS(0) - Tope
                        HRS(3) = Tope
                    End If

                End If

                If AcumEx + HRS(3) > Tope Then
                    HRS(1) = Tope - AcumEx
                    If HRS(1) < 0 Then HRS(1) = 0
                    HRS(2) = HRS(0) - HRS(1)

                    HRS(3) = Tope

                Else
                    HRS(3) = AcumEx + HRS(3)
                End If

            End If

            Return HRS

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Handles manually entered double hours: a captured Cap1 becomes the total, which is added to
    ''' PGR1 and left fully taxable, separate from the time-record pricing of concept 10.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim ConcpetosCollection As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If ConcpetosCollection("10A").Capturado Then
                ConcpetosCollection("10A").Total = ConcpetosCollection("10A").Cap1
            End If

            ConcpetosCollection("PGR1").Total = ConcpetosCollection("PGR1").Total +
                                                ConcpetosCollection("10A").Total

            ConcpetosCollection("10A").Exento = 0
            ConcpetosCollection("10A").Gravado = ConcpetosCollection("10A").Total -
                                                ConcpetosCollection("10A").Exento

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function
End Class
End Namespace
