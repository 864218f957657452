' Holds payroll formula routines, each taking a worker, a period and a concept collection indexed
' by code strings such as "05", "PGR1" or "EX10". Each routine writes Total, Exento and Gravado on
' its concepts and adds the result into group totals: PGR1 for most perceptions, PGR2 for concept
' 08A, and EXEN for the exempt totals gathered by the overtime routine. For a captured concept,
' Cap1 holds the amount or quantity typed in by hand. The overtime routine groups time-extra rows
' by week and passes each week's hours and days to private helpers that return arrays laid out as
' total, exempt, taxed and running exempt. Every routine catches its own exceptions and shows them
' in a message box, so any concept values already written stay as they were when the error
' happened.
#Region " Importaciones "
Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms
#End Region

Imports System.Convert
Imports System.Math
Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the days owed from the previous period as concept DPEND and pays them as concept 05
    ''' at the worker's daily salary. A captured DPEND takes priority over the automatic
    ''' calculation. Concept 05 is not cleared here, so when neither branch sets it, its incoming
    ''' Total is what gets added to PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCON As CLS_COLLECTION_CONCEPTOS
        '
        Try
            '
            mCON = mCONCEPTOS
            '
            mCON("DPEND").Total = 0
            '
            If mCON("DPEND").Capturado Then
                '
                If mCON("DPEND").Cap1 <> 0 Then
                    '
                    mCON("DPEND").Total = mCON("DPEND").Cap1
                    ' A captured day count is used as it stands, so Cap1 = 3 with SueldoDiario 250
                    ' gives concept 05 a Total of 750. A Cap1 of 0 leaves DPEND at the 0 set
                    ' above.
                    mCON("05").Cap1 = mCON("DPEND").Total
                    mCON("05").Total = mCON("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
            Else
                '
                Select Case mPERIODO.TipoNomina.ToString().Trim()
                    ' Nomina type "6" gets no automatic pending days, so DPEND stays 0.
                    Case "6"
                    Case Else
                        ' Pending days are only derived for a worker who had no perceptions in the
                        ' previous period and whose last movement was "A" or "R" with a date
                        ' inside that previous period.
                        If (mTRABAJADOR.PercPeriodoAnt = 0) And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            '
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                '
                                mCON("DPEND").Total = DateDiff(Microsoft.VisualBasic.DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                '
                                If mCON("DPEND").Total < 0 Then mCON("DPEND").Total = 0
                                '
                                mCON("05").Cap1 = mCON("DPEND").Total
                                ' Days are counted from the movement date up to the current
                                ' period's start. For example, a movement on the 10th and a period
                                ' starting on the 16th give 6 days, and at SueldoDiario 300 that
                                ' is 1800. A movement dated after the period start gives a
                                ' negative difference, which is clamped to 0 above.
                                mCON("05").Total = mCON("DPEND").total * mTRABAJADOR.SueldoDiario
                                '
                            End If
                        End If
                        '
                End Select
                '
            End If
            '
            mCON("PGR1").Total = mCON("PGR1").Total + mCON("05").Total
            '
            mCON("05").Exento = 0
            ' Concept 05 is fully taxable: its exempt part is forced to 0, so Gravado equals
            ' Total.
            mCON("05").Gravado = mCON("05").Total - mCON("05").Exento
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
            '
        End Try

    End Function
    ''' <summary>
    ''' Concept 06 takes its captured Cap1 as Total when captured; otherwise its existing Total is
    ''' kept. Either way the amount is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        '
        Try
            '
            mCON = mCONCEPTOS
            '
            If mCON("06").Capturado Then
                '
                mCON("06").Total = mCON("06").Cap1
                '
            End If
            '
            mCON("PGR1").Total = mCON("PGR1").Total + mCON("06").Total
            '
            mCON("06").Exento = 0
            mCON("06").Gravado = mCON("06").Total - mCON("06").Exento
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
            '
        End Try

    End Function
    ''' <summary>
    ''' Adds concept 07 to PGR1 as a fully taxable amount, taking Cap1 as Total only when the
    ''' concept was captured.
    ''' </summary>
    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        '
        Try
            '
            mCON = mCONCEPTOS
            ' When the concept is not captured, Total is not reset here, so whatever value it
            ' arrived with is carried into PGR1.
            If mCON("07").Capturado Then mCON("07").Total = mCON("07").Cap1
            mCON("PGR1").Total = mCON("PGR1").Total + mCON("07").Total
            mCON("07").Exento = 0
            mCON("07").Gravado = mCON("07").Total - mCON("07").Exento
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
            '
        End Try

    End Function
    ''' <summary>
    ''' Same pattern as concept 07, applied to concept 08: the captured Cap1 or the existing Total
    ''' is added to PGR1 with no exempt part.
    ''' </summary>
    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        '
        Try
            '
            mCON = mCONCEPTOS
            If mCON("08").Capturado Then mCON("08").Total = mCON("08").Cap1
            mCON("PGR1").Total = mCON("PGR1").Total + mCON("08").Total
            mCON("08").Exento = 0
            mCON("08").Gravado = mCON("08").Total - mCON("08").Exento
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
            '
        End Try

    End Function
    ''' <summary>
    ''' Computes concept 08A and adds it to PGR2 instead of PGR1. A captured value is only honored
    ''' for companies "004" and "002". Without a capture, qualifying workers of company "001" get 16
    ''' times the zone minimum wage minus concept 31, so concept 31 must already be computed when
    ''' this runs.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mTRA As CLS_TRABAJADORc
        '
        Try
            '
            mCON = mCONCEPTOS
            mTRA = mTRABAJADOR
            mCON("08A").Total = 0
            ' The worker's kardex data is loaded before any of the company, category and
            ' worker-type fields below are read.
            mTRA.LoadKardexBasico()
            '
            If mCON("08A").Capturado Then
                '[AGO-2]
                If mTRA.ClaveCompania.Trim = "004" Or mTRA.ClaveCompania.Trim = "002" Then
                    ' For a captured 08A whose company is not "004" or "002", Total stays at the 0
                    ' set above.
                    mCON("08A").Total = mCON("08A").Cap1
                End If
                '
            Else
                '
                If mTRA.ClaveCompania.Trim = "001" And _
                        mTRA.CategoriaFactor.Trim = "S" And _
                            mTRA.TipoTrabajador.Trim <> "SMA" And _
                                mTRA.Activo Then
                    '
                    Dim SM As Double = gPARAMS02.SalarioMinimoZona
                    Dim SMM As Double = SM * 16
                    '
                    If mCON("31").Total <> 0 Then
                        ' For example, a minimum wage of 100 gives SMM = 1600; if concept 31
                        ' totals 1200, 08A becomes 400. If concept 31 exceeds SMM the result is
                        ' negative, and if concept 31 is 0, 08A stays 0.
                        mCON("08A").Total = SMM - mCON("31").Total
                    End If
                    '
                End If
                '
            End If
            '
            mCON("PGR2").Total = mCON("PGR2").Total + mCON("08A").Total
            '
            mCON("08A").Exento = 0
            ' 08A has no exempt part, so all of it is taxable.
            mCON("08A").Gravado = mCON("08A").Total - mCON("08A").Exento
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
            '
        End Try

    End Function
    ''' <summary>
    ''' Computes overtime in two passes. The first pass merges adjacent time-extra rows of the same
    ''' week into one aggregate per week. The second pass splits each week's hours into doubles (10)
    ''' and triples (11), prices rest days (18), holidays (17) and fixed hours (10C), and shares a
    ''' per-week exempt budget between concepts 10, 17 and 18. When the time-extra collection is
    ''' Nothing, the routine returns before any concept is reset.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_( _
        mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION _
        )
        '
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        '
        Try
            '
            Dim mPERIODOT As CLS_PERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS
            Dim mT As CLS_TRABAJADORc
            '
            mPERIODOT = mPERIODO
            mC = mCONCEPTOS
            mT = mTRABAJADOR
            '
            mC("10").Total = 0
            ' Only 10, EX10 and 11 are reset here. Concepts 17, 18, 10C, their Cap1 values and the
            ' EX17/EX18 totals accumulate on top of whatever they already hold.
            mC("EX10").Total = 0
            mC("11").Total = 0
            '
            Dim mTGR As Double = 0
            Dim mTH As CLS_TIEMPoEXTRA
            ' mHSA holds one aggregate per week, looked up by the week number as a string.
            Dim mHSA As CLS_TIEMPoEXTRA_COLLECTION = New CLS_TIEMPoEXTRA_COLLECTION
            Dim ix As Integer = 0
            '
            Dim mSemanaAnterior As Integer = 0
            '
            For Each mTHA As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                '
                ix = ix + 1
                '
                If mTHA.Semana <> mSemanaAnterior Then
                    ' A week number different from the previous row starts a new aggregate. Rows
                    ' must therefore be sorted by week: a week that reappears after a different
                    ' one starts a fresh aggregate instead of adding to the first.
                    mTH = New CLS_TIEMPoEXTRA()
                    mTH.ClaveConcepto = mTHA.Semana.ToString()
                Else
                    ' A row from the same week as the previous row is added into the aggregate
                    ' already stored under that week's key.
                    mTH = mHSA.Item(mTHA.Semana.ToString())
                End If
                '
                With mTH
                    '
                    .DescansoActuales = .DescansoActuales + mTHA.DescansoActuales
                    '
                    .DescansoAnteriores = .DescansoAnteriores + mTHA.DescansoAnteriores
                    '
                    .DescansoTotal = .DescansoTotal + mTHA.DescansoTotal
                    '
                    .FestivoActual = .FestivoActual + mTHA.FestivoActual
                    '
                    .FestivoAnteriores = .FestivoAnteriores + mTHA.FestivoAnteriores
                    '
                    .FestivoTotal = .FestivoTotal + mTHA.FestivoTotal
                    '
                    .HorasExtraActuales = .HorasExtraActuales + mTHA.HorasExtraActuales
                    '
                    .HorasExtraAnteriores = .HorasExtraAnteriores + mTHA.HorasExtraAnteriores
                    '
                    .HorasExtraTotales = .HorasExtraTotales + mTHA.HorasExtraTotales
                    '
                    .HorasExtra_fijas = .HorasExtra_fijas + mTHA.HorasExtra_fijas
                    '
                End With
                '
                mTH.ClavePeriodo = mTHA.ClavePeriodo

                ' ix ends up as the number of input rows, not weeks. Below it is passed as
                ' nExentos to every helper through mHORAS.
                mTH.Semana = mTHA.Semana
                '
                mHSA.Add(mTH)
                '
                mSemanaAnterior = mTHA.Semana
                '
            Next
            '
            Dim mHORAS As Double
            '
            Dim mTOTAL As Double
            Dim mHPD As Integer
            Dim mMontoExento As Double
            Dim mNumExeHorasExtrasTriples As Integer
            '
            Dim mExento As Integer
            '
            Dim mMXS As Double
            '
            Dim mHEDyTS As Double()
            Dim mHETyTS As Double()
            Dim mFESTIVO As Double()
            Dim mDESCANSO As Double()
            Dim mHEFyTS As Double()
            '
            mSemanaAnterior = 0
            '
            mMXS = GetSalarioMinimo_(mT, mPERIODOT)
            '
            For Each mTHA As CLS_TIEMPoEXTRA In mHSA
                '
                mExento = IIf(Mid(mPERIODOT.Categoria, 1, 1) = "Q", 10, 5)
                ' The exempt budget is rebuilt on every weekly iteration: 10 times the minimum
                ' wage when the period category starts with "Q", otherwise 5 times. With a minimum
                ' wage of 100 that is 1000 or 500.
                mMontoExento = mMXS * mExento
                '
                If mTHA.Semana <> mSemanaAnterior Then
                    ' mTGR is the week's running exempt total. It is passed to each helper as
                    ' AcumEx and then takes that helper's index 3, which already includes AcumEx.
                    ' It starts again from zero when the week changes.
                    mTGR = 0
                End If
                '
                mHORAS = ix
                '
                mHPD = IIf(Mid(mPERIODOT.Categoria, 1, 1) = "Q", 18, 9)
                ' Hours up to the threshold (18 for "Q" periods, 9 otherwise) are double and the
                ' rest are triple. For example, 12 hours with threshold 9 gives 9 doubles and 3
                ' triples; with threshold 18 it gives 12 doubles and 0 triples.
                mNumExeHorasExtrasTriples = mHPD
                '
                With mTHA
                    '
                    .HorasExtraDobles = .HorasExtraDobles + IIf(mTHA.HorasExtraActuales >= mNumExeHorasExtrasTriples, mNumExeHorasExtrasTriples, mTHA.HorasExtraActuales)
                    '
                    .HorasExtraTriples = .HorasExtraTriples + IIf(mTHA.HorasExtraActuales >= mNumExeHorasExtrasTriples, mTHA.HorasExtraActuales - mNumExeHorasExtrasTriples, 0)
                    '
                End With
                '
                If mTH.IsSemanaTrunca = False Then
                    '
                    '---------------------------------------------------------------
                    '
                    mHEDyTS = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTHA.HorasExtraDobles, 0, CInt(mHORAS), mTGR)
                    '
                    mC("10").Cap1 = mC("10").Cap1 + mTHA.HorasExtraDobles
                    ' Index 0 of the helper's result is the full double-time pay and index 1 its
                    ' exempt share.
                    mC("10").Total = mC("10").Total + mHEDyTS(0)
                    ' This takes index 3 even when the week has no double hours; in that case the
                    ' helper returns zeros and the running total becomes 0.
                    mTGR = mHEDyTS(3)
                    mTOTAL = mHEDyTS(1)
                    '
                    If mTOTAL >= mMontoExento Then
                        ' When the helper's exempt share reaches or exceeds what is left of the
                        ' weekly budget, only the remaining budget is booked as exempt and the
                        ' budget is used up. For example, a remaining 300 against an exempt share
                        ' of 400 books 300.
                        mC("EX10").Total = mC("EX10").Total + mMontoExento
                        mC("10").Exento = mC("10").Exento + (mMontoExento)
                        mC("10").Gravado = mC("10").Total - mC("10").Exento
                        mMontoExento = 0
                    Else
                        ' Otherwise the whole exempt share is booked, its taxed part goes to PGR1,
                        ' and the budget shrinks by the exempt amount, floored at 0.
                        mC("EX10").Total = mC("EX10").Total + mHEDyTS(1)
                        mC("PGR1").Total = mC("PGR1").Total + mHEDyTS(2)
                        mC("10").Exento = mC("10").Exento + (mHEDyTS(1))
                        mC("10").Gravado = mC("10").Total - mC("10").Exento
                        mMontoExento = mMontoExento - mHEDyTS(1)
                        mMontoExento = IIf(mMontoExento <= 0, 0, mMontoExento)
                    End If
                    '
                    '---------------------------------------------------------------
                    '
                    mHETyTS = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTHA.HorasExtraTriples)
                    '
                    mC("11").Cap1 = mC("11").Cap1 + mTHA.HorasExtraTriples
                    ' Triple hours have no exempt part: the helper's full amount in index 2 goes
                    ' to PGR1, and concept 11's Exento is set to 0 rather than accumulated.
                    mC("11").Total = mC("11").Total + mHETyTS(0)
                    mC("PGR1").Total = mC("PGR1").Total + mHETyTS(2)
                    mC("11").Exento = 0
                    mC("11").Gravado = mC("11").Total - mC("11").Exento
                    '
                    '
                    '---------------------------------------------------------------
                    '
                    mFESTIVO = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTHA.FestivoActual, 0, mHORAS, mTGR)
                    '
                    mC("17").Cap1 = mC("17").Cap1 + mTHA.FestivoActual
                    mC("17").Total = mC("17").Total + mFESTIVO(0)
                    ' The running exempt total is only replaced when holiday days exist. For zero
                    ' days the helper returns an all-zero array, which would otherwise reset the
                    ' total to 0.
                    If mTHA.FestivoActual > 0 Then mTGR = mFESTIVO(3)
                    mTOTAL = mFESTIVO(1)
                    '
                    If mTOTAL >= mMontoExento Then
                        ' Holiday pay draws on the same weekly budget already reduced by double
                        ' hours, so the double hours booked first have priority.
                        mC("EX17").Total = mC("EX17").Total + mMontoExento
                        mC("17").Exento = mC("17").Exento + (mMontoExento)
                        mC("17").Gravado = mC("17").Total - mC("17").Exento
                        mMontoExento = 0
                    Else
                        mC("EX17").Total = mC("EX17").Total + mFESTIVO(1)
                        mC("PGR1").Total = mC("PGR1").Total + mFESTIVO(2)
                        mC("17").Exento = mC("17").Exento + (mFESTIVO(1))
                        mC("17").Gravado = mC("17").Total - mC("17").Exento
                        mMontoExento = mMontoExento - mFESTIVO(1)
                        mMontoExento = IIf(mMontoExento <= 0, 0, mMontoExento)
                    End If
                    '
                    '
                    '---------------------------------------------------------------
                    '
                    mDESCANSO = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTHA.DescansoActuales, 0, mHORAS, mTGR)
                    '
                    mC("18").Cap1 = mC("18").Cap1 + mTHA.DescansoActuales
                    mC("18").Total = mC("18").Total + mDESCANSO(0)
                    ' As with holidays, the running total only advances when rest days exist, and
                    ' rest-day pay uses whatever budget remains after doubles and holidays.
                    If mTHA.DescansoActuales > 0 Then mTGR = mDESCANSO(3)
                    mTOTAL = mDESCANSO(1)
                    '
                    If mTOTAL >= mMontoExento Then
                        mC("EX18").Total = mC("EX18").Total + mMontoExento
                        mC("18").Exento = mC("18").Exento + (mMontoExento)
                        mC("18").Gravado = mC("18").Total - mC("18").Exento
                        mMontoExento = 0
                    Else
                        mC("EX18").Total = mC("EX18").Total + mDESCANSO(1)
                        mC("PGR1").Total = mC("PGR1").Total + mDESCANSO(2)
                        mC("18").Exento = mC("18").Exento + (mDESCANSO(1))
                        mC("18").Gravado = mC("18").Total - mC("18").Exento
                        mMontoExento = mMontoExento - mDESCANSO(1)
                        mMontoExento = IIf(mMontoExento <= 0, 0, mMontoExento)
                    End If
                    '
                    '
                    '---------------------------------------------------------------
                    '
                    mHEFyTS = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mTHA.HorasExtra_fijas, 0, CInt(mHORAS), mTGR)
                    '
                    mC("10C").Cap1 = mC("10C").Cap1 + mTHA.HorasExtra_fijas
                    ' Fixed hours are not checked against the weekly budget: the helper's exempt
                    ' share goes straight to EX10, and its taxed share goes to PGR1.
                    mC("10C").Total = mC("10C").Total + mHEFyTS(0)
                    mC("EX10").Total = mC("EX10").Total + mHEFyTS(1)
                    mC("PGR1").Total = mC("PGR1").Total + mHEFyTS(2)
                    mC("10C").Exento = mC("10C").Exento + (mHEFyTS(1))
                    mC("10C").Gravado = mC("10C").Total - mC("10C").Exento
                    If mTHA.HorasExtra_fijas > 0 Then mTGR = mHEFyTS(3)
                    '
                    '--------------------------------------------------------------------
                    '
                    mSemanaAnterior = mTHA.Semana
                    '
                End If
                '
            Next
            '
            mC("EXEN").Total = mC("EXEN").Total + mC("EX10").Total
            ' The three exempt accumulators are added to EXEN after all weeks are processed.
            ' Because EX17 and EX18 are not reset here, any value they held before this call is
            ' added as well.
            mC("EXEN").Total = mC("EXEN").Total + mC("EX17").Total
            mC("EXEN").Total = mC("EXEN").Total + mC("EX18").Total
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            '
        End Try
        '
    End Function
    ''' <summary>
    ''' Prices triple hours at SueldoDiario / 8 * 3 per hour, all taxable. For example, SueldoDiario
    ''' 400 and 3 hours give 50 * 3 * 3 = 450 in indexes 0 and 2, with indexes 1 and 3 left at 0.
    ''' Zero or negative hours return an all-zero array. On an exception the message is shown and
    ''' the function returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        '
        Dim hedc(3) As Double
        '
        Try
            '
            Dim mT As CLS_TRABAJADORc
            mT = mTRABAJADOR
            '
            If Horas > 0 Then
                '
                hedc(0) = (mT.SueldoDiario / 8) * 3 * Horas
                hedc(2) = hedc(0)
                '
                hedc(2) = hedc(0)
                '
            End If
            '
            Return hedc
            '
        Catch ex As Exception
            '
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            '
        End Try
    End Function
    ''' <summary>
    ''' Returns [total, exempt, taxed, running exempt] for double hours priced at SueldoDiario / 8 *
    ''' 2 per hour. The exempt cap vDiaria is the minimum wage times 10 for "Q" periods or 5
    ''' otherwise. AcumEx is the week's exempt total before this call, and index 3 returns the new
    ''' total, capped at vDiaria. Zero or negative hours return all zeros; an exception returns
    ''' Nothing after the message box.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double) As Double()
        '
        Dim hedc(4) As Double
        '
        Try
            '
            Dim vDiaria As Double
            Dim mT As CLS_TRABAJADORc
            Dim mP As CLS_PERIODO
            Dim mExe As Double
            Dim mSal As Double
            '
            mT = mTRABAJADOR
            mP = mPERIODO
            '
            If Horas > 0 Then
                '
                mSal = GetSalarioMinimo_(mT, mP)
                mExe = IIf(Mid(mP.Categoria, 1, 1) = "Q", 10, 5)
                vDiaria = mSal * mExe
                '
                hedc(0) = ((mT.SueldoDiario / 8)) * 2 * Horas
                '
                If mT.SueldoDiario <= mSal Then
                    ' A worker earning at most the minimum wage gets the whole amount exempt, and
                    ' index 2 stays 0.
                    hedc(1) = hedc(0)
                    hedc(3) = hedc(0)
                Else
                    ' Otherwise half the pay is exempt, up to vDiaria. For example, SueldoDiario
                    ' 400 and 4 hours give 400 of pay; with a minimum wage of 100 and vDiaria 500,
                    ' 200 is exempt and 200 taxed.
                    If hedc(0) / 2 <= vDiaria Then
                        hedc(1) = hedc(0) / 2
                        hedc(2) = hedc(0) / 2
                        hedc(3) = hedc(0) / 2
                    Else
                        hedc(1) = vDiaria
                        hedc(2) = hedc(0) - vDiaria
                        hedc(3) = vDiaria
                    End If
                End If
                '
                If AcumEx + hedc(3) > vDiaria Then
                    ' If the week already carries exempt amounts, only the room left under vDiaria
                    ' stays exempt. Continuing the example with AcumEx 400: exempt becomes 100,
                    ' taxed becomes 300, and the running total becomes 500.
                    hedc(1) = vDiaria - AcumEx
                    If hedc(1) < 0 Then hedc(1) = 0
                    hedc(2) = hedc(0) - hedc(1)
                    hedc(3) = vDiaria
                Else
                    hedc(3) = AcumEx + hedc(3)
                End If
                '
            End If
            '
            Return hedc
            '
        Catch ex As Exception
            '
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
            '
        End Try
    End Function
    ''' <summary>
    ''' Works like the double-hours helper, but with an hourly base of SueldoDiario / 7 * 2 and a
    ''' cap of always 5 times the minimum wage, whatever the period category. For example,
    ''' SueldoDiario 350, 2 hours and a minimum wage of 100 give 200 of pay, with 100 exempt, 100
    ''' taxed and a cap of 500.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double) As Double()
        '
        Dim hedc(4) As Double
        '
        Try
            '
            Dim vDiaria As Double
            Dim mT As CLS_TRABAJADORc
            Dim mP As CLS_PERIODO
            Dim mSal As Double
            '
            mT = mTRABAJADOR
            mP = mPERIODO
            '
            If Horas > 0 Then
                '
                mSal = GetSalarioMinimo_(mT, mP)
                '
                vDiaria = mSal * 5
                '
                hedc(0) = ((mT.SueldoDiario / 7)) * 2 * Horas
                '
                If mT.SueldoDiario <= mSal Then
                    hedc(1) = hedc(0)
                    hedc(3) = hedc(0)
                Else
                    If hedc(0) / 2 <= vDiaria Then
                        hedc(1) = hedc(0) / 2
                        hedc(2) = hedc(0) / 2
                        hedc(3) = hedc(0) / 2
                    Else
                        hedc(1) = vDiaria
                        hedc(2) = hedc(0) - vDiaria
                        hedc(3) = vDiaria
                    End If
                End If
                '
                If AcumEx + hedc(3) > vDiaria Then
                    hedc(1) = vDiaria - AcumEx
                    If hedc(1) < 0 Then hedc(1) = 0
                    hedc(2) = hedc(0) - hedc(1)
                    hedc(3) = vDiaria
                Else
                    hedc(3) = AcumEx + hedc(3)
                End If
                '
            End If
            '
            Return hedc
            '
        Catch ex As Exception
            '
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
            '
        End Try
    End Function
    ''' <summary>
    ''' Prices rest days at twice SueldoDiario per day, with half exempt for workers above the
    ''' minimum wage, split the same way as the hour helpers. The cap is the minimum wage times 5
    ''' times nExentos, which the caller fills with the input row count. For example, a minimum wage
    ''' of 100 and 2 rows give a cap of 1000.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, AcumEx As Double) As Double()
        '
        Dim dc(4) As Double
        '
        Try
            '
            Dim vDiaria As Double
            Dim mT As CLS_TRABAJADORc
            Dim mP As CLS_PERIODO
            Dim mSal As Double
            '
            mT = mTRABAJADOR
            mP = mPERIODO
            '
            If Dias > 0 Then
                '
                mSal = GetSalarioMinimo_(mT, mP)
                '
                vDiaria = mSal * 5 * nExentos
                '
                dc(0) = mT.SueldoDiario * 2 * Dias
                '
                If mT.SueldoDiario <= mSal Then
                    ' At or below the minimum wage, the full rest-day pay is exempt and nothing is
                    ' taxed.
                    dc(1) = dc(0)
                    dc(3) = dc(0)
                Else
                    If dc(0) / 2 <= vDiaria Then
                        dc(1) = dc(0) / 2
                        dc(2) = dc(0) / 2
                        dc(3) = dc(0) / 2
                    Else
                        dc(1) = vDiaria
                        dc(2) = dc(0) - vDiaria
                        dc(3) = vDiaria
                    End If
                End If
                '
                If AcumEx + dc(3) > vDiaria Then
                    ' The running-total rule matches the hour helpers: exempt is cut to vDiaria
                    ' minus AcumEx, never below 0, and the running total is pinned at vDiaria.
                    dc(1) = vDiaria - AcumEx
                    If dc(1) < 0 Then dc(1) = 0
                    dc(2) = dc(0) - dc(1)
                    dc(3) = vDiaria
                Else
                    dc(3) = AcumEx + dc(3)
                End If
                '
            End If
            '
            Return dc
            '
        Catch ex As Exception
            '
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
            '
        End Try
    End Function
    ''' <summary>
    ''' Same rule as rest days, applied to holidays, except that nExentos is recalculated from the
    ''' day count instead of taken from the caller.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, AcumEx As Double) As Double()
        '
        Dim dc(4) As Double
        '
        Try
            '
            Dim vDiaria As Double
            Dim mT As CLS_TRABAJADORc
            Dim mP As CLS_PERIODO
            Dim mSal As Double
            '
            mT = mTRABAJADOR
            mP = mPERIODO
            '
            If Dias > 0 Then
                '
                mSal = GetSalarioMinimo_(mT, mP)
                ' Rounds fractional days up: 1.5 days gives 2 and 2 days stays 2, so with a
                ' minimum wage of 100 the cap for 1.5 days is 100 * 5 * 2 = 1000.
                nExentos = IIf(Dias - Truncate(CDec(Dias)) > 0, Truncate(CDec(Dias)) + 1, Truncate(CDec(Dias)))
                vDiaria = mSal * 5 * nExentos
                '
                dc(0) = mT.SueldoDiario * 2 * Dias
                '
                If mT.SueldoDiario <= mSal Then
                    dc(1) = dc(0)
                    dc(3) = dc(0)
                Else
                    If dc(0) / 2 <= vDiaria Then
                        dc(1) = dc(0) / 2
                        dc(2) = dc(0) / 2
                        dc(3) = dc(0) / 2
                    Else
                        dc(1) = vDiaria
                        dc(2) = dc(0) - vDiaria
                        dc(3) = vDiaria
                    End If
                End If
                '
                If AcumEx + dc(3) > vDiaria Then
                    dc(1) = vDiaria - AcumEx
                    If dc(1) < 0 Then dc(1) = 0
                    dc(2) = dc(0) - dc(1)
                    dc(3) = vDiaria
                Else
                    dc(3) = AcumEx + dc(3)
                End If
                '
            End If
            '
            Return dc
            '
        Catch ex As Exception
            '
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
            '
        End Try
    End Function
    ''' <summary>
    ''' Adds concept 10A to PGR1 as fully taxable, taking the captured Cap1 as Total when present
    ''' and otherwise keeping the existing Total.
    ''' </summary>
    Public Function p_10A_HorasDobles( _
        mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        mANUALES As CLS_COLLECTION_CONCEPTOS, _
        mSALDOS As CLS_SALDOS_COLLECTION, _
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
        )
        '
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        '
        Try
            '
            mCON = mCONCEPTOS
            If mCON("10A").Capturado Then mCON("10A").Total = mCON("10A").Cap1
            mCON("PGR1").Total = mCON("PGR1").Total + mCON("10A").Total
            mCON("10A").Exento = 0
            mCON("10A").Gravado = mCON("10A").Total - mCON("10A").Exento
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
            '
        End Try
        '
    End Function
End Class
