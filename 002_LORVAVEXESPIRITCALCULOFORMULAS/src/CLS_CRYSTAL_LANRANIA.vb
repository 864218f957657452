' Computes payroll concept amounts for one worker and period by writing into a shared concept
' collection keyed by codes such as "05", "10", "PGR1" and "EXEN". Each public p_ routine reads a
' captured value (Capturado, Cap1) or derives an amount, then sets Total, Exento and Gravado and
' adds amounts into the accumulator concepts PGR1, PGR2 or EXEN. The overtime routine first groups
' time rows by week, then splits hours into doubles and triples and calls private helpers that
' return arrays of total, exempt, taxable and running exempt amounts, capped by multiples of the
' GetSalarioMinimo_ value. None of the functions assign a return value, so callers get Nothing and
' the results exist only in the collection. Many fields are updated with +=, so a routine run
' twice without a reset adds twice.
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Imports LORVAVEX.DATOS.MOD_FUNCIONES


Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Pending days go in "DPEND" and their pay in "05". The days come from Cap1 when DPEND is
    ''' captured and nonzero. Otherwise they are derived for a worker with PercPeriodoAnt of zero
    ''' whose last movement is "A" or "R" and is dated inside the previous period: the calendar-day
    ''' gap from that movement to the current period start. Pay is days times SueldoDiario, fully
    ''' taxable, and is added to PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' DPEND is zeroed first so a worker matching neither branch ends with zero days;
                ' "05" is not reset here, so when no branch assigns it, its prior Total is what
                ' reaches PGR1 below.
                .Item("DPEND").Total = 0.0
                '*** Validar Cap1 
                If .Item("DPEND").Capturado Then
                    ' A captured Cap1 of zero leaves DPEND at zero and "05" untouched; the
                    ' automatic branch is not tried because the ElseIf hangs off Capturado.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And ((mTRABAJADOR.UltimoMovimiento = "A") _
                      Or (mTRABAJADOR.UltimoMovimiento = "R")) Then


                    ' Both bounds are inclusive, so a movement on the first or last day of the
                    ' previous period qualifies.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt _
                    And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                        ' DateInterval.DayOfYear yields a whole-day difference, the same as
                        ' DateInterval.Day. Example: movement on the 25th of a 30-day month,
                        ' period starting on the 1st of the next month gives 6 days; with
                        ' SueldoDiario 300 the "05" Total is 1800.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear _
                                                        , mTRABAJADOR.FechaUltimoMov _
                                                        , mPERIODO.FechaInicial)
                        ' Clamp for a movement dated after the current period start, which would
                        ' give a negative difference.
                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0

                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                End If


                ' Runs on every path, so PGR1 grows by whatever "05".Total holds, including a
                ' value set before this call.
                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            ' A failure stops the routine where it happens and is only shown to the user; concept
            ' fields already written keep their partial values. The other routines handle errors
            ' the same way.
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 replaces Total only when captured; otherwise the existing Total is kept. The whole
    ''' amount is exempt and none is taxable, and unlike "05", "07", "08" and "10A" it is not added
    ''' to PGR1.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If .Item("06").Capturado Then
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
    ''' Captured Cap1 replaces Total, otherwise the Total already in the collection is used; the
    ''' whole amount goes to PGR1 and is fully taxable. p_08_CompensacionEXT and p_10A_HorasDobles
    ''' follow the same pattern for their own codes.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If .Item("07").Capturado Then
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
    ''' Same steps as p_07_CompensacionRET, applied to concept "08".
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If .Item("08").Capturado Then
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
    ''' Resets "08A", calls LoadKardexBasico on the worker, then uses Cap1 when captured. Otherwise,
    ''' for an active worker whose CategoriaFactor is not "C", it derives the amount from a limit
    ''' and concept "31". The result goes to PGR2, not PGR1, and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            With mCONCEPTOS
                With mTRABAJADOR
                    '***: actualizar datos básicos
                    mCONCEPTOS.Item("08A").Total = 0.0
                    mCONCEPTOS.Item("08A").Exento = 0
                    mCONCEPTOS.Item("08A").Gravado = 0
                    ' Called before any worker field is read in this routine, so the Activo and
                    ' CategoriaFactor checks below see the worker as it stands after this call.
                    .LoadKardexBasico()
                    '*** Validar Cap1 o Automático
                    If mCONCEPTOS.Item("08A").Capturado Then
                        mCONCEPTOS.Item("08A").Total = mCONCEPTOS.Item("08A").Cap1
                    ElseIf .Activo And Not mTRABAJADOR.CategoriaFactor = "C" Then
                        Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoZona
                        ' Example: SalarioMinimoZona 200 gives a limit of 10000; with "31" at
                        ' 7000, "08A" becomes 3000. If "31" is above the limit the result is
                        ' negative and is still added to PGR2.
                        Dim LimiteHrsDesayuno As Double = SalarioMinimo * 50
                        ' When "31" is zero, "08A" keeps the zero set above.
                        If Not mCONCEPTOS.Item("31").Total = 0 Then
                            mCONCEPTOS.Item("08A").Total = LimiteHrsDesayuno - mCONCEPTOS.Item("31").Total
                        End If
                    End If

                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("08A").Total

                    mCONCEPTOS.Item("08A").Exento = 0
                    mCONCEPTOS.Item("08A").Gravado = mCONCEPTOS.Item("08A").Total - mCONCEPTOS.Item("08A").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    'HORAS EXTRAS DE LUNES A SABADO ***
    'REGLA DE OPERACION 
    'OBTENER LAS HORAS EXTRAS PRO SEMANA
    'CADA SEMANA CON SU PROPIA REGLA DE OPERACION
    'las horas se pagan al doble en las primera 9 y al triple las restantes en cada semana
    'hasta llegar a las 30 horas de los 6 dias de trabajo
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' A Nothing time collection leaves at once, before any concept is reset, so "10", "EX10"
        ' and "11" keep their previous totals.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            Dim mPER As CLS_PERIODO = mPERIODO


            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Semana As Integer
                    Dim mExentoSmg As Integer
                    Dim NumSemana As Double


                    '*** i.;e. también las fijas
                    Dim NumDiasLaborados As Double
                    Dim NumDiasLaboradosAnt As Double
                    Dim NumDiasLaboradosTot As Double


                    '*** Validar Cap1 
                    .Item("10").Total = 0.0
                    ' Only the Totals of "10", "EX10" and "11" are zeroed. "10C", "17", "18",
                    ' "EX17", "EX18", all Exento and Cap1 fields, PGR1 and EXEN are increased with
                    ' += below, so they build on whatever they hold when this routine starts.
                    .Item("EX10").Total = 0.0
                    .Item("11").Total = 0.0
                    'inicializar 
                    Dim AcumEx As Double = 0
                    '**********************
                    'agrupado por semana
                    '**********************
                    Dim mCONCEPTOSHrsAGR As New CLS_TIEMPoEXTRA_COLLECTION

                    Dim mCONCEPTOHRS As CLS_TIEMPoEXTRA
                    Dim mCONCEPTOHRSAGR As CLS_TIEMPoEXTRA

                    ' ix counts every input row, not weeks; after the loop its final value becomes
                    ' nExentos for every helper call.
                    Dim ix As Integer = 0
                    ' Consecutive rows with the same Semana are summed into one aggregate keyed by
                    ' the week number as text. Rows must arrive ordered by week, because each row
                    ' is compared only with the previous row's week; a week that reappears after
                    ' another week starts a fresh aggregate.
                    For Each mCONCEPTOHRS In mCONCEPTOSHrs
                        ix += 1

                        ' Semana starts at the Integer default of 0, so the first row opens a new
                        ' aggregate unless its own week is 0, in which case it goes to the lookup
                        ' branch instead.
                        If mCONCEPTOHRS.Semana <> Semana Then
                            mCONCEPTOHRSAGR = New CLS_TIEMPoEXTRA
                            mCONCEPTOHRSAGR.ClaveConcepto = CStr(mCONCEPTOHRS.Semana)
                        Else
                            mCONCEPTOHRSAGR = mCONCEPTOSHrsAGR.Item(CStr(mCONCEPTOHRS.Semana))
                        End If

                        mCONCEPTOHRSAGR.DescansoActuales += mCONCEPTOHRS.DescansoActuales
                        mCONCEPTOHRSAGR.DescansoAnteriores += mCONCEPTOHRS.DescansoAnteriores
                        mCONCEPTOHRSAGR.DescansoTotal += mCONCEPTOHRS.DescansoTotal

                        mCONCEPTOHRSAGR.FestivoActual += mCONCEPTOHRS.FestivoActual
                        mCONCEPTOHRSAGR.FestivoAnteriores += mCONCEPTOHRS.FestivoAnteriores
                        mCONCEPTOHRSAGR.FestivoTotal += mCONCEPTOHRS.FestivoTotal

                        mCONCEPTOHRSAGR.HorasExtraActuales += mCONCEPTOHRS.HorasExtraActuales
                        mCONCEPTOHRSAGR.HorasExtraAnteriores += mCONCEPTOHRS.HorasExtraAnteriores
                        mCONCEPTOHRSAGR.HorasExtraTotales += mCONCEPTOHRS.HorasExtraTotales

                        mCONCEPTOHRSAGR.HorasExtra_fijas += mCONCEPTOHRS.HorasExtra_fijas


                        mCONCEPTOHRSAGR.ClavePeriodo = mCONCEPTOHRS.ClavePeriodo
                        mCONCEPTOHRSAGR.Semana = mCONCEPTOHRS.Semana

                        mCONCEPTOSHrsAGR.Add(mCONCEPTOHRSAGR)

                        Semana = mCONCEPTOHRS.Semana
                    Next

                    '*********************
                    'reiniciar subíndice por semana
                    Semana = 0
                    ' NumSemana holds the value returned by GetSalarioMinimo_ and is the base of
                    ' the weekly cap TopeR.
                    NumSemana = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPER))

                    For Each mCONCEPTOHRS In mCONCEPTOSHrsAGR

                        ' Categories starting with "Q" use 10 times the base, all others 5. TopeR
                        ' is rebuilt for each aggregated week, so the cap applies per week.
                        ' Example: base 200 in a non-Q category gives 1000 per week.
                        mExentoSmg = CInt(IIf(Mid(mPER.Categoria, 1, 1) = "Q", 10, 5))
                        Dim TopeR As Double = NumSemana * mExentoSmg

                        ' AcumEx, the running exempt amount handed to the helpers, restarts when a
                        ' new week is reached. Semana is only updated inside the IsSemanaTrunca
                        ' block, so when that block is skipped AcumEx resets for every aggregate.
                        If mCONCEPTOHRS.Semana <> Semana Then AcumEx = 0
                        Dim nExentos As Double = ix
                        'numero horas para relizar el tope monetario en
                        Dim nHorasDobles As Integer = CInt(IIf(Mid(mPER.Categoria, 1, 1) = "Q", 18, 9))
                        With mCONCEPTOHRS
                            ' Only HorasExtraActuales enters the split; the Anteriores and Totales
                            ' sums gathered above are not used here.
                            .HorasExtraDobles += IIf(mCONCEPTOHRS.HorasExtraActuales >= nHorasDobles, nHorasDobles, mCONCEPTOHRS.HorasExtraActuales)
                            .HorasExtraTriples += IIf(mCONCEPTOHRS.HorasExtraActuales >= nHorasDobles, (mCONCEPTOHRS.HorasExtraActuales - nHorasDobles), 0)
                        End With

                        ' The condition reads IsSemanaTrunca from mCONCEPTOHRSAGR, the last
                        ' aggregate built by the grouping loop, not from the week being processed,
                        ' so the same outcome applies to every week in this loop.
                        If Not mCONCEPTOHRSAGR.IsSemanaTrunca Then
                            '*** PA DOBLES
                            Dim Resultado() As Double
                            ' Resultado holds total in 0, exempt in 1, taxable in 2, and in 3 a
                            ' running exempt that already includes the AcumEx passed in or equals
                            ' the helper's cap; that slot-3 value is then added onto AcumEx.
                            Resultado = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOHRS.HorasExtraDobles, 0, CInt(nExentos), AcumEx)
                            .Item("10").Cap1 += mCONCEPTOHRS.HorasExtraDobles
                            .Item("10").Total += Resultado(0)
                            AcumEx += Resultado(3)
                            Dim MontoExento As Double
                            MontoExento = Resultado(1)

                            ' When the exempt part reaches the week's remaining cap, only TopeR is
                            ' booked as exempt and the cap is used up; in this branch nothing is
                            ' added to PGR1. Example: TopeR 1000 and exempt 1200 add 1000 to EX10
                            ' and "10".Exento.
                            If MontoExento >= TopeR Then
                                .Item("EX10").Total += TopeR
                                .Item("10").Exento += TopeR
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                TopeR = 0
                            Else
                                ' Below the cap the helper's exempt and taxable parts are booked
                                ' as returned, and TopeR shrinks by the exempt part, floored at
                                ' zero.
                                .Item("EX10").Total += Resultado(1)
                                .Item("PGR1").Total += Resultado(2)
                                .Item("10").Exento += Resultado(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                TopeR -= Resultado(1)
                                TopeR = CDbl(IIf(TopeR <= 0, 0, TopeR))
                            End If

                            '*** pa TRIPLES
                            Dim tri() As Double
                            ' Triples are wholly taxable: tri(1) is never set, and "11".Exento is
                            ' overwritten with 0 each week rather than accumulated.
                            tri = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCONCEPTOHRS.HorasExtraTriples)

                            .Item("11").Cap1 += mCONCEPTOHRS.HorasExtraTriples
                            .Item("11").Total += tri(0) '*** Solo a dos concptos ***
                            .Item("PGR1").Total += tri(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                            '*** pa FESTIVOS
                            Dim DX() As Double
                            ' The nExentos passed here is replaced inside SUB_FESTIVO_ by the
                            ' rounded-up count of festive days.
                            DX = SUB_FESTIVO_(mTRABAJADOR, mPERIODO _
                                              , mCONCEPTOHRS.FestivoActual _
                                              , 0, nExentos, AcumEx)

                            .Item("17").Cap1 += mCONCEPTOHRS.FestivoActual
                            .Item("17").Total += DX(0) '*** Solo a dos concptos ***
                            AcumEx += DX(3)

                            ' With both TopeR and DX(1) at zero this branch still runs, since 0 >=
                            ' 0; if "17" has any Total, 0.01 is booked as exempt. Festive pay
                            ' never adds to PGR1 in this routine.
                            If DX(1) >= TopeR Then
                                If TopeR > 0 Then
                                    .Item("EX17").Total += TopeR
                                    .Item("17").Exento += TopeR
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    TopeR = 0
                                ElseIf .Item("17").Total <> 0 Then
                                    .Item("EX17").Total += 0.01
                                    .Item("17").Exento += 0.01
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    TopeR = 0
                                End If
                            Else
                                If DX(1) <> 0 Then
                                    .Item("EX17").Total += DX(1)
                                    .Item("17").Exento += DX(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    TopeR -= DX(1)
                                    TopeR = CDbl(IIf(TopeR <= 0, 0, TopeR))
                                ElseIf .Item("17").Total <> 0 And DX(1) > 0 Then
                                    .Item("EX17").Total += 0.01
                                    .Item("17").Exento += 0.01
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    TopeR = 0
                                End If

                            End If

                            '*** pa Descanso 
                            Dim X() As Double
                            X = SUB_DESCANSO_(mTRABAJADOR, mPERIODO _
                                              , mCONCEPTOHRS.DescansoActuales _
                                              , 0, nExentos, AcumEx)

                            .Item("18").Cap1 += mCONCEPTOHRS.DescansoActuales
                            .Item("18").Total += X(0) '*** Solo a dos concptos ***
                            AcumEx += X(3)

                            ' Rest days follow the doubles pattern: exempt is limited by the
                            ' remaining TopeR, and the taxable part reaches PGR1 only in the
                            ' below-cap branch.
                            If X(1) >= TopeR Then
                                .Item("EX18").Total += TopeR
                                .Item("18").Exento += TopeR
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                TopeR = 0
                            Else
                                .Item("EX18").Total += X(1)
                                .Item("PGR1").Total += X(2)
                                .Item("18").Exento += X(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                TopeR -= X(1)
                                TopeR = CDbl(IIf(TopeR <= 0, 0, TopeR))
                            End If


                            '*** PA DOBLES FIJAS
                            Dim PF() As Double
                            ' Fixed doubles neither check nor reduce TopeR; their exempt part goes
                            ' straight to EX10 and "10C", limited only by the helper's own cap
                            ' against AcumEx.
                            PF = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mCONCEPTOHRS.HorasExtra_fijas, 0 _
                                                       , CInt(nExentos), AcumEx)


                            .Item("10C").Cap1 += mCONCEPTOHRS.HorasExtra_fijas
                            .Item("10C").Total += PF(0)
                            .Item("EX10").Total += PF(1)
                            .Item("PGR1").Total += PF(2)
                            .Item("10C").Exento += PF(1)
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                            AcumEx += PF(3)

                            ' Records the week as processed so the AcumEx reset above does not
                            ' fire for a following aggregate of the same week.
                            Semana = mCONCEPTOHRS.Semana
                        End If

                    Next

                    ' EXEN receives the exempt totals once, after all weeks; EX10 was zeroed at
                    ' the start, but EX17 and EX18 were not, so any values they held on entry are
                    ' added as well.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With


            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function
    '10   HORAS EXTRAS Con EXENTO''
    ''''''''''''TRIPLES''''''''''
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' Tr has four slots. Hours at or below zero return all zeros. Example: SueldoDiario 400
        ' and 3 hours give 400/8 = 50 per hour, times 3, times 3 = 450, all taxable. If an
        ' exception occurs before the assignment below, the function returns Nothing and the
        ' caller's indexing fails inside its own Try.
        Dim Tr(3) As Double
        'Tr(0) = TOTAL 
        'Tr(1) = EXENTO  
        'Tr(2) = GRAVADO 
        'Tr(3) = ACUMULA EXENTOS 

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Tr(0) = CDbl(.SueldoDiario / 8 * 3 * Horas)
                    Tr(2) = Tr(0)
                    Tr(2) = Tr(0)
                End If

                SUB_HORAS_EXTRAS_TRIPLES_01_ = Tr

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function
    '''''''''''DOBLES ''''''''''
    'nota: para atender la ISR
    '10    HORAS EXTRAS Con EXENTO''
    '10.1  horas extras triples
    '10.2  horas dobles
    '10.3  dias de descanso obligatorio
    '10.4  dias festivos


    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal Horas As Double, ByVal MontoAnterior As Double _
                                                , ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        ' HrsD has five slots, and only 0 to 3 are filled. The cap mIngresosAcumulablesPeriodo is
        ' the GetSalarioMinimo_ value times 10 for "Q" categories, times 5 otherwise. Hours at or
        ' below zero return zeros, with slot 3 at zero rather than AcumEx.
        Dim HrsD(4) As Double
        'HrsD(0) = TOTAL SIN EXENTO 
        'HrsD(1) = EXENTO  
        'HrsD(2) = GRAVADO 
        'HrsD(3) = ACUMULA EXENTOS 
        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    Dim SalarioMinimo As Double
                    Dim mIngresosAcumulablesPeriodo As Double

                    SalarioMinimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                    Dim exSmg As Double
                    'i.:e salar minimo semanal
                    exSmg = CDbl(IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5))
                    mIngresosAcumulablesPeriodo = SalarioMinimo * exSmg

                    ' Example: SueldoDiario 400 and 10 hours give 400/8 × 2 × 10 = 1000.
                    HrsD(0) = CDbl(.SueldoDiario / 8 * 2 * Horas)
                    ' Pay at or below the minimum value is fully exempt, and slot 2 stays 0. Above
                    ' it, half is exempt, limited to the cap. Example: minimum 200 and cap 1000; a
                    ' total of 1000 gives 500 exempt and 500 taxable, and a total of 3000 gives
                    ' 1000 exempt and 2000 taxable.
                    If .SueldoDiario <= SalarioMinimo Then
                        HrsD(1) = HrsD(0)
                        HrsD(3) = HrsD(0)
                    Else
                        If HrsD(0) / 2 <= mIngresosAcumulablesPeriodo Then
                            HrsD(1) = HrsD(0) / 2
                            HrsD(2) = HrsD(0) / 2
                            HrsD(3) = HrsD(0) / 2

                        Else
                            HrsD(1) = mIngresosAcumulablesPeriodo
                            HrsD(2) = HrsD(0) - mIngresosAcumulablesPeriodo
                            HrsD(3) = mIngresosAcumulablesPeriodo
                        End If
                    End If

                    ' Limits the exempt part by what earlier items already exempted. Example:
                    ' AcumEx 700 plus 500 new is 1200, above 1000, so the exempt part becomes 300
                    ' and slot 3 becomes 1000. Slot 2 is not recalculated, so exempt plus taxable
                    ' can fall short of the total.
                    If AcumEx + HrsD(3) > mIngresosAcumulablesPeriodo Then
                        HrsD(1) = mIngresosAcumulablesPeriodo - AcumEx
                        If HrsD(1) < 0 Then HrsD(1) = 0
                        HrsD(3) = mIngresosAcumulablesPeriodo
                    Else
                        HrsD(3) = AcumEx + HrsD(3)
                    End If

                End If
                SUB_HORAS_EXTRAS_DOBLES_P_ = HrsD
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function
    'horas extras fijas
    '10.5  horas dobles fijas
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal Horas As Double, ByVal MontoAnterior As Double _
                                               , ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        ' Follows the same steps as SUB_HORAS_EXTRAS_DOBLES_P_, except the hourly rate is
        ' SueldoDiario/7 and the cap is always 5 times the minimum, whatever the category.
        ' Example: SueldoDiario 350 and 4 hours give 50 × 2 × 4 = 400; with minimum 200 the cap is
        ' 1000, giving 200 exempt and 200 taxable.
        Dim HrsF(4) As Double
        'HrsF(0) = TOTAL SIN EXENTO 
        'HrsF(1) = EXENTO  
        'HrsF(2) = GRAVADO 
        'HrsF(3) = ACUMULA EXENTOS 
        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    Dim SalarioMinimo As Double
                    Dim mIngresosAcumulablesPeriodo As Double

                    SalarioMinimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                    mIngresosAcumulablesPeriodo = SalarioMinimo * 5

                    HrsF(0) = CDbl(.SueldoDiario / 7 * 2 * Horas)
                    If .SueldoDiario <= SalarioMinimo Then
                        HrsF(1) = HrsF(0)
                        HrsF(3) = HrsF(0)
                    Else
                        If HrsF(0) / 2 <= mIngresosAcumulablesPeriodo Then
                            HrsF(1) = HrsF(0) / 2
                            HrsF(2) = HrsF(0) / 2
                            HrsF(3) = HrsF(0) / 2

                        Else
                            HrsF(1) = mIngresosAcumulablesPeriodo
                            HrsF(2) = HrsF(0) - mIngresosAcumulablesPeriodo
                            HrsF(3) = mIngresosAcumulablesPeriodo
                        End If
                    End If

                    If AcumEx + HrsF(3) > mIngresosAcumulablesPeriodo Then
                        HrsF(1) = mIngresosAcumulablesPeriodo - AcumEx
                        If HrsF(1) < 0 Then HrsF(1) = 0
                        HrsF(3) = mIngresosAcumulablesPeriodo
                    Else
                        HrsF(3) = AcumEx + HrsF(3)
                    End If

                End If

                SUB_HORAS_EXTRAS_FIJAS_P_ = HrsF
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function


    ''10.3  dias de descanso obligatorio===============================
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal Dias As Double, ByVal MontoAnterior As Double _
                                    , ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        ' Pays double the daily wage per day, with the exempt part capped at minimum × 5 ×
        ' nExentos; from p_10_HORAS_EXTRAS_, nExentos is the count of raw time rows. Example:
        ' minimum 200 and nExentos 3 give a cap of 3000; SueldoDiario 400 and 2 days give 1600
        ' total, 800 exempt and 800 taxable.
        Dim De(4) As Double
        'De(0) = TOTAL 
        'De(1) = EXENTO  
        'De(2) = GRAVADO 
        'De(3) = ACUMULA EXENTOS 
        Try

            With mTRABAJADOR
                Dim SalarioMinimo As Double
                Dim mIngresosAcumulablesPeriodo As Double
                ' Days at or below zero skip everything and return an all-zero array.
                If Dias > 0 Then

                    SalarioMinimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                    'i.:e
                    mIngresosAcumulablesPeriodo = SalarioMinimo * 5 * nExentos

                    De(0) = CDbl(.SueldoDiario * 2 * Dias)

                    '*** Validando si el SD < 1 S.M 
                    If .SueldoDiario <= SalarioMinimo Then
                        De(1) = De(0)
                        De(3) = De(0)
                    Else
                        '***  1 SMG X 5 DE EXENTO X # EXENTO 
                        If De(0) / 2 <= mIngresosAcumulablesPeriodo Then
                            De(1) = De(0) / 2
                            De(2) = De(0) / 2
                            De(3) = De(0) / 2
                        Else
                            De(1) = mIngresosAcumulablesPeriodo
                            De(2) = De(0) - mIngresosAcumulablesPeriodo
                            De(3) = mIngresosAcumulablesPeriodo
                        End If

                    End If

                    '*** Comparar con acumulador 
                    If AcumEx + De(3) > mIngresosAcumulablesPeriodo Then
                        De(1) = mIngresosAcumulablesPeriodo - AcumEx
                        If De(1) < 0 Then De(1) = 0
                        De(3) = mIngresosAcumulablesPeriodo
                    Else
                        De(3) = AcumEx + De(3)
                    End If

                End If


                SUB_DESCANSO_ = De

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Uses the same arithmetic as SUB_DESCANSO_, except that the nExentos argument is replaced by
    ''' the day count rounded up to a whole number before the cap is built.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal Dias As Double, ByVal MontoAnterior As Double _
                                    , ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim De(4) As Double
        'De(0) = TOTAL 
        'De(1) = EXENTO  
        'De(2) = GRAVADO 
        'De(3) = ACUMULA EXENTOS 
        Try

            With mTRABAJADOR
                Dim SalarioMinimo As Double
                Dim mIngresosAcumulablesPeriodo As Double
                If Dias > 0 Then

                    SalarioMinimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                    '*** EX153 ***
                    If Dias - CDbl(Decimal.Truncate(CDec(Dias))) > 0 Then
                        nExentos = CDbl(Decimal.Add(Decimal.Truncate(CDec(Dias)), 1D))
                    Else
                        nExentos = CDbl(Decimal.Truncate(CDec(Dias)))
                    End If

                    'i.:e
                    mIngresosAcumulablesPeriodo = SalarioMinimo * 5 * nExentos

                    ' Example: SueldoDiario 300 and 1.5 days give 900 total; with minimum 200 the
                    ' cap is 2000, so half is exempt: 450 exempt and 450 taxable.
                    De(0) = CDbl(.SueldoDiario * 2 * Dias)

                    '*** Validando si el SD < 1 S.M 
                    If .SueldoDiario <= SalarioMinimo Then
                        De(1) = De(0)
                        De(3) = De(0)
                    Else
                        '***  1 SMG X 5 DE EXENTO X # EXENTO 
                        If De(0) / 2 <= mIngresosAcumulablesPeriodo Then
                            De(1) = De(0) / 2
                            De(2) = De(0) / 2
                            De(3) = De(0) / 2
                        Else
                            De(1) = mIngresosAcumulablesPeriodo
                            De(2) = De(0) - mIngresosAcumulablesPeriodo
                            De(3) = mIngresosAcumulablesPeriodo
                        End If

                    End If

                    '*** Comparar con acumulador 
                    If AcumEx + De(3) > mIngresosAcumulablesPeriodo Then
                        De(1) = mIngresosAcumulablesPeriodo - AcumEx
                        If De(1) < 0 Then De(1) = 0
                        De(3) = mIngresosAcumulablesPeriodo
                    Else
                        De(3) = AcumEx + De(3)
                    End If

                End If


                SUB_FESTIVO_ = De

            End With

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Captured Cap1 replaces Total; the amount is added to PGR1 and is fully taxable, with no
    ''' weekly cap, unlike the doubles computed in p_10_HORAS_EXTRAS_.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS

                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If


                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

End Class
