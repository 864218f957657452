' Prices payroll concepts for one worker in one period by reading and writing the Total, Cap1,
' Cap2, Exento and Gravado fields of entries in a concept collection keyed by string codes such as
' "05", "10", "17" and "EXEN". The public p_ methods handle one concept each and return nothing
' useful; their whole result is the changed collection. p_10_HORAS_EXTRAS_ groups overtime records
' by week and calls the private SUB_ helpers, which return Double arrays (index 0 gross amount, 1
' exempt part, 2 taxable part, 3 running exempt total) that it spreads over concepts 10, 11, 17,
' 18 and 10C under one exempt allowance per week. Every method catches its own exceptions, shows
' them in a MessageBox and leaves whatever fields were already set.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES

Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO
#Region "CONCEPTOS"

    ''' <summary>
    ''' Three cases are checked in order, and only the first that applies runs: a captured "DPEND"
    ''' day count, then a captured "05" amount, then a day count taken from the last movement date.
    ''' mANUALES, mSALDOS and mTIEMPoEXTRA are not read.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Both totals start at zero so that when no case applies, or the captured value is
                ' zero, no earlier amount is left. "05".Cap1 is not reset here.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        ' The captured days are scaled before pricing. For example, Cap1 = 3 gives
                        ' 3 × 1.1666 = 3.4998 days, and with SueldoDiario 200 the "05" total is
                        ' 699.96.
                        .Item("DPEND").Total = .Item("DPEND").Cap1 * 1.1666
                        .Item("05").Cap1 = .Item("DPEND").Total
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                ' With only "05" captured, Cap1 is taken as the amount itself. A zero Cap1 leaves
                ' the total at the zero set above.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then .Item("05").Total = .Item("05").Cap1
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And _
                       (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    ' The automatic case also needs PercPeriodoAnt = 0 and a last movement of "A"
                    ' or "R". The movement date must fall inside the previous period, with both
                    ' ends included. VB's And evaluates both sides.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                        mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' DateDiff counts calendar days from the movement date to the period
                        ' start. A movement on the 10th with a period starting on the 16th gives
                        ' 6; a movement after the start gives a negative count, which the next
                        ' line clamps to 0.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                        .Item("05").Cap1 = .Item("DPEND").Total
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            ' For categories starting with "S", the 1.1666 factor goes only into
                            ' the amount, while "05".Cap1 keeps the raw day count. For example, 6
                            ' days at 200 gives 1399.92 here and 1200 in the other branch.
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario * 1.1666
                        Else
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' The whole amount is taxable: Exento is forced to 0, so Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' Any failure, such as a code missing from the collection, ends the method after this
            ' message. Fields already written keep their values.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured entry copies Cap1 into Total. An entry that is not captured keeps the Total it
    ''' already had. Either way the whole amount is exempt and nothing is taxable.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs in two passes. The first merges the overtime records into one record per week. The
    ''' second splits each week's hours into doubles and triples, prices them through the SUB_
    ''' helpers, and shares one exempt allowance (SalMinExen) across concepts 10, 17 and 18 in that
    ''' order, then adds 10C. Finally it adds the EX10, EX17 and EX18 totals into "EXEN".
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no overtime collection the method returns before any reset, so every concept keeps
        ' its previous values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            Dim mPer As CLS_PERIODO
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim mTRA As CLS_TRABAJADORc
            Dim mSemanas As CLS_TIEMPoEXTRA_COLLECTION
            Dim mSemana As CLS_TIEMPoEXTRA = Nothing
            Dim mTiempo As CLS_TIEMPoEXTRA
            Dim SemanaAnterior As Integer = 0
            Dim nRegistros As Integer
            Dim AcumEx, SalMin, SalMinExen, nDias, mExento As Double
            Dim nExentos, nLimite, LimiteDobles As Integer
            Dim ResDobles(), ResTriples(), ResFestivo(), ResDescanso(), ResFijas() As Double

            mPer = mPERIODO
            mCon = mCONCEPTOS
            mTRA = mTRABAJADOR
            ' Only these three totals are reset. The Cap1, Exento and Total fields of 17, 18 and
            ' 10C, the exempt fields of 10, and EX17, EX18 and EXEN are all accumulated with +=
            ' and not cleared here.
            mCon.Item("10").Total = 0
            mCon.Item("EX10").Total = 0
            mCon.Item("11").Total = 0
            AcumEx = 0
            mSemanas = New CLS_TIEMPoEXTRA_COLLECTION
            nRegistros = 0
            ' A new week record starts whenever Semana differs from the previous record's Semana;
            ' otherwise the existing week is looked up by its key. Grouping therefore depends on
            ' records of the same week being next to each other. nRegistros counts raw records,
            ' not weeks.
            For Each mTiempo In mCONCEPTOSHrs
                nRegistros += 1
                If mTiempo.Semana <> SemanaAnterior Then
                    mSemana = New CLS_TIEMPoEXTRA
                    mSemana.ClaveConcepto = mTiempo.Semana.ToString()
                Else
                    mSemana = mSemanas(mTiempo.Semana.ToString())
                End If
                mSemana.DescansoActuales += mTiempo.DescansoActuales
                mSemana.DescansoAnteriores += mTiempo.DescansoAnteriores
                mSemana.DescansoTotal += mTiempo.DescansoTotal
                mSemana.FestivoActual += mTiempo.FestivoActual
                mSemana.FestivoAnteriores += mTiempo.FestivoAnteriores
                mSemana.FestivoTotal += mTiempo.FestivoTotal
                mSemana.HorasExtraActuales += mTiempo.HorasExtraActuales
                mSemana.HorasExtraAnteriores += mTiempo.HorasExtraAnteriores
                mSemana.HorasExtraTotales += mTiempo.HorasExtraTotales
                mSemana.HorasExtra_fijas += mTiempo.HorasExtra_fijas
                mSemana.ClavePeriodo = mTiempo.ClavePeriodo
                mSemana.Semana = mTiempo.Semana
                mSemanas.Add(mSemana)
                SemanaAnterior = mTiempo.Semana
            Next
            ' SemanaAnterior is reused in the second pass to notice when the week changes.
            SemanaAnterior = 0
            SalMin = GetSalarioMinimo_(mTRA, mPer)
            For Each mTiempo In mSemanas
                ' The allowance factor is 10 for categories starting with "Q" and 5 otherwise, and
                ' it is rebuilt for every week. For example, SalMin 100 in a "Q" period gives an
                ' allowance of 1000.
                nExentos = IIf(Mid(mPer.Categoria, 1, 1) = "Q", 10, 5)
                SalMinExen = SalMin * nExentos
                ' AcumEx, the exempt amount already used, restarts when the week differs from the
                ' last processed one.
                If mTiempo.Semana <> SemanaAnterior Then AcumEx = 0
                ' The raw record count is passed to the helpers as their nExentos argument. Only
                ' SUB_DESCANSO_ uses it, to multiply its cap.
                nDias = nRegistros
                ' Hours up to the limit (18 for "Q", 9 otherwise) are doubles, and the excess is
                ' triples. For example, 12 hours against a limit of 9 gives 9 doubles and 3
                ' triples. Both are added with += to the week record.
                nLimite = IIf(Mid(mPer.Categoria, 1, 1) = "Q", 18, 9)
                LimiteDobles = nLimite
                mTiempo.HorasExtraDobles += IIf(mTiempo.HorasExtraActuales >= LimiteDobles, LimiteDobles, mTiempo.HorasExtraActuales)
                mTiempo.HorasExtraTriples += IIf(mTiempo.HorasExtraActuales >= LimiteDobles, mTiempo.HorasExtraActuales - LimiteDobles, 0)
                ' The whole pricing block depends on IsSemanaTrunca of mSemana, which still holds
                ' the last record built in the grouping loop.
                If Not mSemana.IsSemanaTrunca Then
                    ResDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTiempo.HorasExtraDobles, 0, CInt(nDias), AcumEx)
                    mCon.Item("10").Cap1 += mTiempo.HorasExtraDobles
                    ' Index 0 is the gross amount of the doubles. Index 3 is added to AcumEx so
                    ' the later helpers see the exempt amount already used.
                    mCon.Item("10").Total += ResDobles(0)
                    AcumEx += ResDobles(3)
                    mExento = ResDobles(1)
                    ' When the exempt part reaches the remaining allowance, only the allowance is
                    ' exempt and the allowance drops to 0. Otherwise the whole exempt part is
                    ' booked and the allowance shrinks, floored at 0. For example, with an
                    ' allowance of 500, an exempt part of 300 leaves 200; a following part of 250
                    ' books only 200.
                    If mExento >= SalMinExen Then
                        mCon.Item("EX10").Total += SalMinExen
                        mCon.Item("10").Exento += SalMinExen
                        mCon.Item("10").Gravado = mCon.Item("10").Total - mCon.Item("10").Exento
                        SalMinExen = 0
                    Else
                        mCon.Item("EX10").Total += ResDobles(1)
                        mCon.Item("10").Exento += ResDobles(1)
                        mCon.Item("10").Gravado = mCon.Item("10").Total - mCon.Item("10").Exento
                        SalMinExen -= ResDobles(1)
                        SalMinExen = IIf(SalMinExen <= 0, 0, SalMinExen)
                    End If

                    ' Triples are fully taxable. Only index 0 is used, and Exento is assigned 0
                    ' rather than accumulated.
                    ResTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTiempo.HorasExtraTriples)
                    mCon.Item("11").Cap1 += mTiempo.HorasExtraTriples
                    mCon.Item("11").Total += ResTriples(0)
                    mCon.Item("11").Exento = 0
                    mCon.Item("11").Gravado = mCon.Item("11").Total - mCon.Item("11").Exento

                    ResFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTiempo.FestivoActual, 0, nDias, AcumEx)
                    mCon.Item("17").Cap1 += mTiempo.FestivoActual
                    mCon.Item("17").Total += ResFestivo(0)
                    AcumEx += ResFestivo(3)
                    mExento = ResFestivo(1)
                    ' When the allowance is already used up but concept 17 has an amount, 0.01 is
                    ' still booked as exempt, and the allowance stays at 0.
                    If mExento >= SalMinExen Then
                        If SalMinExen > 0 Then
                            mCon.Item("EX17").Total += SalMinExen
                            mCon.Item("17").Exento += SalMinExen
                            mCon.Item("17").Gravado = mCon.Item("17").Total - mCon.Item("17").Exento
                            SalMinExen = 0
                        ElseIf mCon.Item("17").Total <> 0 Then
                            mCon.Item("EX17").Total += 0.01
                            mCon.Item("17").Exento += 0.01
                            mCon.Item("17").Gravado = mCon.Item("17").Total - mCon.Item("17").Exento
                            SalMinExen = 0
                        End If
                    Else
                        ' A nonzero exempt part below the remaining allowance is booked in full
                        ' and taken off the allowance.
                        If mExento <> 0 Then
                            mCon.Item("EX17").Total += mExento
                            mCon.Item("17").Exento += mExento
                            mCon.Item("17").Gravado = mCon.Item("17").Total - mCon.Item("17").Exento
                            SalMinExen -= mExento
                            SalMinExen = IIf(SalMinExen <= 0, 0, SalMinExen)
                        ElseIf mCon.Item("17").Total <> 0 And mExento > 0 Then
                            mCon.Item("EX17").Total += 0.01
                            mCon.Item("17").Exento += 0.01
                            mCon.Item("17").Gravado = mCon.Item("17").Total - mCon.Item("17").Exento
                            SalMinExen = 0
                        End If
                    End If

                    ' Unlike the doubles, the rest-day helper multiplies its cap by nDias, the raw
                    ' record count.
                    ResDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTiempo.DescansoActuales, 0, nDias, AcumEx)
                    mCon.Item("18").Cap1 += mTiempo.DescansoActuales
                    mCon.Item("18").Total += ResDescanso(0)
                    AcumEx += ResDescanso(3)
                    mExento = ResDescanso(1)
                    If mExento >= SalMinExen Then
                        mCon.Item("EX18").Total += SalMinExen
                        mCon.Item("18").Exento += SalMinExen
                        mCon.Item("18").Gravado = mCon.Item("18").Total - mCon.Item("18").Exento
                        SalMinExen = 0
                    Else
                        mCon.Item("EX18").Total += ResDescanso(1)
                        mCon.Item("18").Exento += ResDescanso(1)
                        mCon.Item("18").Gravado = mCon.Item("18").Total - mCon.Item("18").Exento
                        SalMinExen -= ResDescanso(1)
                        SalMinExen = IIf(SalMinExen <= 0, 0, SalMinExen)
                    End If

                    ' The exempt part of the fixed hours goes straight into EX10 and 10C.Exento
                    ' without being checked against the remaining SalMinExen.
                    ResFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mTiempo.HorasExtra_fijas, 0, CInt(nDias), AcumEx)
                    mCon.Item("10C").Cap1 += mTiempo.HorasExtra_fijas
                    mCon.Item("10C").Total += ResFijas(0)
                    mCon.Item("EX10").Total += ResFijas(1)
                    mCon.Item("10C").Exento += ResFijas(1)
                    mCon.Item("10C").Gravado = mCon.Item("10C").Total - mCon.Item("10C").Exento
                    AcumEx += ResFijas(3)
                    ' Only weeks that passed the truncation check update SemanaAnterior.
                    SemanaAnterior = mTiempo.Semana
                End If
            Next
            ' "EXEN" is added to, not replaced, so it also carries whatever it held before. EX17
            ' and EX18 include their values from before this call, because they are not reset
            ' here.
            mCon.Item("EXEN").Total += mCon.Item("EX10").Total
            mCon.Item("EXEN").Total += mCon.Item("EX17").Total
            mCon.Item("EXEN").Total += mCon.Item("EX18").Total
        Catch ex As Exception
            ' A failure stops the loop. Concepts already updated for earlier weeks keep those
            ' amounts.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns a five-element array: 0 gross, 1 exempt, 2 taxable, 3 the caller's AcumEx plus the
    ''' new exempt amount, or the cap. MontoAnterior and nExentos are not read. With Horas zero or
    ''' negative, every element stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim Resultado(4) As Double
        Dim SalMin, SalMinExen As Double
        Dim nExen As Double
        Dim mTRABAJADOR_ As CLS_TRABAJADORc : Dim mPERIODO_ As CLS_PERIODO
        Try
            With mTRABAJADOR
                mTRABAJADOR_ = mTRABAJADOR
                mPERIODO_ = mPERIODO
                If Horas > 0 Then

                    SalMin = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                    ' The cap is SalMin times 10 for "Q" categories and times 5 otherwise, the
                    ' same factor p_10 uses.
                    nExen = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    SalMinExen = SalMin * nExen
                    ' Gross is SueldoDiario / 8 × 2 × Horas. For example, a wage of 400 and 3
                    ' hours gives 300.
                    Resultado(0) = (.SueldoDiario / 8) * 2 * Horas
                    ' If the wage does not exceed SalMin, the whole gross is exempt and index 2
                    ' stays 0. Otherwise half is exempt, up to the cap. For example, with SalMin
                    ' 100 and a cap of 500, a gross of 300 gives 150 exempt and 150 taxable; a
                    ' gross of 1400 gives 500 and 900.
                    If .SueldoDiario <= SalMin Then
                        Resultado(1) = Resultado(0)
                        Resultado(3) = Resultado(0)
                    Else
                        If Resultado(0) / 2 <= SalMinExen Then
                            Resultado(1) = Resultado(0) / 2
                            Resultado(2) = Resultado(0) / 2
                            Resultado(3) = Resultado(0) / 2

                        Else
                            Resultado(1) = SalMinExen
                            Resultado(2) = Resultado(0) - SalMinExen
                            Resultado(3) = SalMinExen

                        End If
                    End If
                    ' Limits the exempt amount by what the week has already used. For example,
                    ' with AcumEx 400, a new 150 and a cap of 500, only 100 is exempt and index 3
                    ' becomes 500. With AcumEx 200, index 3 becomes 350. Index 2 is not adjusted
                    ' here.
                    If AcumEx + Resultado(3) > SalMinExen Then
                        Resultado(1) = SalMinExen - AcumEx
                        If Resultado(1) < 0 Then Resultado(1) = 0
                        Resultado(3) = SalMinExen
                    Else
                        Resultado(3) = AcumEx + Resultado(3)
                    End If
                End If
            End With
            ' On an exception the function shows the message and ends without a Return, so it
            ' yields Nothing. The caller then fails when it indexes the result, which is caught by
            ' its own handler.
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns a four-element array. Gross (SueldoDiario / 8 × 3 × Horas) goes in index 0 and is
    ''' copied to index 2, while exempt index 1 stays 0. For example, a wage of 400 and 2 hours
    ''' gives 300. Hours of zero or less leave the array all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal Horas As Double) As Double()
        Dim Resultado(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Resultado(0) = (.SueldoDiario / 8) * 3 * Horas
                    Resultado(2) = Resultado(0)
                    Resultado(2) = Resultado(0)
                End If
            End With
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same layout and capping as the doubles helper, but gross is SueldoDiario × 2 × Dias, and the
    ''' cap grows with the number of days. MontoAnterior and the incoming nExentos value are not
    ''' used.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal Dias As Double, ByVal MontoAnterior As Double,
                        ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim Resultado(4) As Double
        Dim SalMin, SalMinExen As Double
        Dim mTRABAJADOR_ As CLS_TRABAJADORc : Dim mPERIODO_ As CLS_PERIODO
        Try
            With mTRABAJADOR
                mTRABAJADOR_ = mTRABAJADOR
                mPERIODO_ = mPERIODO
                If Dias > 0 Then
                    SalMin = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                    ' Fractional days round up for the cap. For example, Dias 1.5 gives 2 and a
                    ' cap of SalMin × 5 × 2; Dias 2 stays 2. Option Strict Off allows the implicit
                    ' Double-to-Decimal conversion here.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    SalMinExen = SalMin * 5 * nExentos
                    Resultado(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SalMin Then
                        Resultado(1) = Resultado(0)
                        Resultado(3) = Resultado(0)
                    Else
                        If Resultado(0) / 2 <= SalMinExen Then

                            Resultado(1) = Resultado(0) / 2
                            Resultado(2) = Resultado(0) / 2
                            Resultado(3) = Resultado(0) / 2

                        Else
                            Resultado(1) = SalMinExen
                            Resultado(2) = Resultado(0) - SalMinExen
                            Resultado(3) = SalMinExen
                        End If
                    End If
                    If AcumEx + Resultado(3) > SalMinExen Then
                        Resultado(1) = SalMinExen - AcumEx
                        If Resultado(1) < 0 Then Resultado(1) = 0
                        Resultado(3) = SalMinExen
                    Else
                        Resultado(3) = AcumEx + Resultado(3)
                    End If
                End If
            End With
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same layout as SUB_FESTIVO_, but the cap is SalMin × 5 × nExentos, taken from the caller.
    ''' From p_10 this is the raw record count; for example, 3 records with SalMin 100 give a cap of
    ''' 1500. A zero nExentos gives a cap of 0.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                    ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim Resultado(4) As Double
        Dim SalMin, SalMinExen As Double
        Dim mTRABAJADOR_ As CLS_TRABAJADORc : Dim mPERIODO_ As CLS_PERIODO
        Try
            With mTRABAJADOR
                mTRABAJADOR_ = mTRABAJADOR
                mPERIODO_ = mPERIODO
                If Dias > 0 Then

                    SalMin = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                    SalMinExen = SalMin * 5 * nExentos
                    Resultado(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SalMin Then
                        Resultado(1) = Resultado(0)
                        Resultado(3) = Resultado(0)
                    Else
                        If Resultado(0) / 2 <= SalMinExen Then
                            Resultado(1) = Resultado(0) / 2
                            Resultado(2) = Resultado(0) / 2
                            Resultado(3) = Resultado(0) / 2

                        Else
                            Resultado(1) = SalMinExen
                            Resultado(2) = Resultado(0) - SalMinExen
                            Resultado(3) = SalMinExen
                        End If
                    End If
                    If AcumEx + Resultado(3) > SalMinExen Then
                        Resultado(1) = SalMinExen - AcumEx
                        If Resultado(1) < 0 Then Resultado(1) = 0
                        Resultado(3) = SalMinExen
                    Else
                        Resultado(3) = AcumEx + Resultado(3)
                    End If
                End If
            End With
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capping as the doubles helper, but gross divides the wage by 7, and the cap is fixed at
    ''' SalMin × 5 with no category factor. nExentos is not read. For example, a wage of 700 and 2
    ''' hours gives a gross of 400.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                    ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim Resultado(4) As Double
        Dim SalMin, SalMinExen As Double
        Dim mTRABAJADOR_ As CLS_TRABAJADORc : Dim mPERIODO_ As CLS_PERIODO
        Try
            With mTRABAJADOR
                mTRABAJADOR_ = mTRABAJADOR
                mPERIODO_ = mPERIODO
                If Horas > 0 Then

                    SalMin = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                    SalMinExen = SalMin * 5
                    Resultado(0) = (.SueldoDiario / 7) * 2 * Horas
                    If .SueldoDiario <= SalMin Then
                        Resultado(1) = Resultado(0)
                        Resultado(3) = Resultado(0)
                    Else
                        If Resultado(0) / 2 <= SalMinExen Then
                            Resultado(1) = Resultado(0) / 2
                            Resultado(2) = Resultado(0) / 2
                            Resultado(3) = Resultado(0) / 2

                        Else
                            Resultado(1) = SalMinExen
                            Resultado(2) = Resultado(0) - SalMinExen
                            Resultado(3) = SalMinExen
                        End If
                    End If
                    If AcumEx + Resultado(3) > SalMinExen Then
                        Resultado(1) = SalMinExen - AcumEx
                        If Resultado(1) < 0 Then Resultado(1) = 0
                        Resultado(3) = SalMinExen
                    Else
                        Resultado(3) = AcumEx + Resultado(3)
                    End If
                End If
            End With
            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured nonzero Cap1 gives Cap1 × SueldoDiario × 2; for example, 1.5 at 300 gives 900. A
    ''' captured zero Cap1 takes Cap2 as the amount, or 0. An entry that is not captured uses the
    ''' Cap1 formula. The result is fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        If .Item("15").Cap2 <> 0 Then .Item("15").Total = .Item("15").Cap2 Else .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is rebuilt from Cap1 and Cap2 whether or not it was captured, and is also added to
    ''' "PGR1", so each call adds it there again.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mSalMin As Double
                Dim mPer As CLS_PERIODO = mPERIODO
                mSalMin = GetSalarioMinimo_(mTRABAJADOR, mPer)
                mCon.Item("17").Total = mCon.Item("17").Cap1 * .SueldoDiario * 2 + mCon.Item("17").Cap2
                mCon.Item("PGR1").Total += mCon.Item("17").Total
                mCon.Item("17").Exento = 0
                ' Half of the amount is exempt, capped at SalMin × 5 when Cap1 is below 2 and at
                ' SalMin × 10 otherwise. For example, Cap1 3 at a wage of 500 gives 3000; half is
                ' 1500, capped to 1000 with SalMin 100, leaving 2000 taxable.
                If mCon.Item("17").Cap1 < 2 Then
                    If (mCon.Item("17").Total / 2 > mSalMin * 5) Then
                        mCon.Item("17").Exento = mSalMin * 5
                    Else
                        mCon.Item("17").Exento = mCon.Item("17").Total / 2
                    End If
                Else
                    If (mCon.Item("17").Total / 2 > (mSalMin * 10)) Then
                        mCon.Item("17").Exento = (mSalMin * 10)
                    Else
                        mCon.Item("17").Exento = mCon.Item("17").Total / 2
                    End If
                End If
                ' EX17 is overwritten here, not added to, unlike in p_10_HORAS_EXTRAS_.
                mCon.Item("EX17").Total = mCon.Item("17").Exento
                mCon.Item("17").Gravado = mCon.Item("17").Total - mCon.Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Recomputes Total only for a captured entry: a nonzero Cap1 gives Cap1 × wage × 2, otherwise
    ''' Cap2 or 0. An entry that is not captured keeps its existing Total but still gets the exempt
    ''' split below.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mSalMin As Double
                Dim mPer As CLS_PERIODO = mPERIODO

                mSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If mCon.Item("18").Capturado Then
                    If mCon.Item("18").Cap1 <> 0 Then
                        mCon.Item("18").Total = mCon.Item("18").Cap1 * .SueldoDiario * 2
                    Else
                        If mCon.Item("18").Cap2 <> 0 Then mCon.Item("18").Total = mCon.Item("18").Cap2 Else mCon.Item("18").Total = 0
                    End If
                End If
                mCon.Item("18").Exento = 0
                ' Uses the same two caps as concept 17. For example, Cap1 1 at a wage of 300 gives
                ' 600, half is 300, and with SalMin 100 the cap of 500 lets all 300 be exempt.
                If mCon.Item("18").Cap1 < 2 Then
                    If mCon.Item("18").Total / 2 > (mSalMin * 5) Then mCon.Item("18").Exento = mSalMin * 5 Else mCon.Item("18").Exento = mCon.Item("18").Total / 2
                Else
                    If mCon.Item("18").Total / 2 > (mSalMin * 10) Then mCon.Item("18").Exento = mSalMin * 10 Else mCon.Item("18").Exento = mCon.Item("18").Total / 2
                End If
                ' EX18 is replaced by this concept's exempt amount. Gravado is the rest of Total.
                mCon.Item("EX18").Total = mCon.Item("18").Exento
                mCon.Item("18").Gravado = mCon.Item("18").Total - mCon.Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
