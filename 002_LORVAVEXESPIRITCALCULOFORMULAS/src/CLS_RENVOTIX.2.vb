' Payroll concept calculations that read and write entries of a concept collection keyed by code,
' such as "05", "10" and "PGR1", using the worker's daily salary and the period data. Each public
' method sets a concept's Total, then splits it into Exento and Gravado, and some methods also add
' the amount to the running totals "PGR1", "PGR2" or "EXEN". Several results depend on entries
' written by other methods, so the order of the calls matters. For example, "08A" reads the total
' of "31". The overtime method groups time records by week and then charges each week's amounts
' against one exemption cap, using private helpers that return amount, exempt, taxable and
' accumulated values in a Double array. Errors are caught inside each method and shown in a
' message box, not thrown.
Imports LORVAVEX.CORE
Imports LORVAVEX.CORE.EXT
Imports LORVAVEX.ESPIRIT
Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Works out the pending-days concept "DPEND" and its paid concept "05" in one of three ways. A
    ''' captured day count is multiplied by the daily salary. A captured "05" amount is used as it
    ''' is. Otherwise, on operation "N", the days are counted from a hire or re-entry date that fell
    ''' inside the previous period.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals are reset first, so if no branch below applies, "05" ends at zero. A
                ' captured "DPEND" with Cap1 = 0 also leaves zero and does not fall through to the
                ' "05" branch.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' When "DPEND" is captured, Cap1 holds days. "05" gets the days in Cap1 and days ×
                ' SueldoDiario in Total. For example, 4 days at 250 gives 1000.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Here Cap1 holds a ready amount, not days, so it is copied without
                    ' multiplying.
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0 Then
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        ' Only applies when the previous period paid nothing (PercPeriodoAnt = 0)
                        ' and the worker's last movement ("A" or "R"), or with no movement the
                        ' hire date, lies inside the previous period's date range.
                        If Operacion.Trim = "N" Then
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' DayOfYear behaves as a plain day count between the two
                                    ' dates. For example, a movement on the 10th and a period
                                    ' starting on the 16th gives 6 days. A date after the period
                                    ' start gives a negative count, which is clamped to 0.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                                ' Same calculation as above, but counted from FechaIngreso for a
                                ' worker whose UltimoMovimiento is blank.
                                If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            End If
                        End If
                    End If
                End If
                ' Pending days are treated as fully taxable in every branch.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reimbursement concept "06". A captured Cap1 replaces the Total. Otherwise the existing Total
    ''' is kept, and all of it is marked exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Compensation concept "07". It takes the captured amount if there is one, adds the Total to
    ''' "PGR1", and treats the whole amount as taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' "PGR1" is added to, not set, so calling this twice for the same worker counts
                ' the amount twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as "07", but for concept "08". Its Total is also added to "PGR1" and is fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Compensation concept "08A". It fills the gap between 50 daily units and what concept "31"
    ''' already paid, and the result goes into "PGR2".
    ''' </summary>
    Public Function p_08A_CompensacionCCT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                .Item("08A").Exento = 0
                .Item("08A").Gravado = 0
                mTRABAJADOR.LoadKardexBasico()

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' Only active workers whose CategoriaFactor is not "C" get the computed
                    ' amount. Others get zero unless it is captured.
                    If mTRABAJADOR.Activo And mTRABAJADOR.CategoriaFactor <> "C" Then
                        ' AplicaUma = "SI" picks the UMA daily value, and any other value picks
                        ' SalarioMinimoDf. For example, a rate of 100 gives 5000 for 50 days.
                        Dim vUMA As Double = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim vUMA_MES As Double = vUMA * 50
                        ' "31" must already hold its Total for this period. With a rate of 100 and
                        ' "31" = 3200, "08A" = 1800. If "31" is above 5000 the result is negative,
                        ' because it is not clamped. If "31" is zero, "08A" stays zero.
                        If .Item("31").Total <> 0 Then
                            .Item("08A").Total = vUMA_MES - .Item("31").Total
                        End If
                    End If
                End If
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overtime, holiday, rest-day and fixed-hours pay (concepts "10", "11", "17", "18" and "10C")
    ''' built from time records. Records are first merged by week. Then each week's exempt amounts
    ''' are charged against a shared cap that shrinks as concepts use it.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim cTIEMPO_EXTRA As CLS_TIEMPoEXTRA
                    ' Only these three totals are reset here. The Cap1, Exento and Total of "17",
                    ' "18" and "10C", and "EX17" and "EX18", keep whatever they already hold and
                    ' are added to.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    Dim item As CLS_TIEMPoEXTRA
                    Dim mDIAS As Double
                    Dim mACUMULADO As Double
                    Dim mEXTRAS As CLS_TIEMPoEXTRA_COLLECTION
                    mACUMULADO = 0
                    mEXTRAS = New CLS_TIEMPoEXTRA_COLLECTION
                    Dim i As Integer
                    Dim mSemanaAnt As Integer

                    i = 0
                    ' Only adjacent records with the same Semana are merged into one aggregate,
                    ' whose key is the week number as text. "i" counts the raw records and is
                    ' later passed to the helpers as mDIAS.
                    For Each item In mCONCEPTOSHrs
                        i += 1
                        If item.Semana <> mSemanaAnt Then
                            cTIEMPO_EXTRA = New CLS_TIEMPoEXTRA
                            cTIEMPO_EXTRA.ClaveConcepto = item.Semana.ToString
                        Else
                            cTIEMPO_EXTRA = mEXTRAS.Item(item.Semana.ToString)
                        End If
                        With cTIEMPO_EXTRA
                            .DescansoActuales += item.DescansoActuales
                            .DescansoAnteriores += item.DescansoAnteriores
                            .DescansoTotal += item.DescansoTotal
                            .FestivoActual += item.FestivoActual
                            .FestivoAnteriores += item.FestivoAnteriores
                            .FestivoTotal += item.FestivoTotal
                            .HorasExtraActuales += item.HorasExtraActuales
                            .HorasExtraAnteriores += item.HorasExtraAnteriores
                            .HorasExtraTotales += item.HorasExtraTotales
                            .HorasExtra_fijas += item.HorasExtra_fijas
                            .ClavePeriodo = item.ClavePeriodo
                            .Semana = item.Semana
                        End With
                        mEXTRAS.Add(cTIEMPO_EXTRA)
                        mSemanaAnt = item.Semana
                    Next
                    Dim mUMA_Diaria_Decada As Double

                    mSemanaAnt = 0
                    ' The exemption base is the UMA daily value when "10" has Exento_UMA set, or
                    ' the minimum wage otherwise.
                    mUMA_Diaria_Decada = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    For Each item In mEXTRAS
                        Dim mHrDec As Integer
                        Dim mHrs_DblesTplesPermitidas_decada As Double
                        ' The cap is 10 daily units for categories starting with "Q" and 5 for the
                        ' rest. It is rebuilt on each pass, so every week starts with a fresh cap.
                        ' For example, a rate of 100 and a weekly category give 500.
                        mHrDec = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        mHrs_DblesTplesPermitidas_decada = mUMA_Diaria_Decada * mHrDec
                        ' The accumulated exempt amount passed to the helpers restarts when the
                        ' week changes. mSemanaAnt only advances inside the block below.
                        If item.Semana <> mSemanaAnt Then mACUMULADO = 0
                        Dim mDatos() As Double
                        mDIAS = i
                        ' Actual overtime hours are split at 18 (for "Q") or 9 (otherwise): hours
                        ' up to the limit are doubles and the rest are triples. For example, 12
                        ' weekly hours gives 9 doubles and 3 triples. Both values are added to
                        ' what the item already holds.
                        Dim nExentos As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                        Dim mHorasTriplesPermitidas As Integer = nExentos
                        '*****MARZO_2024
                        item.HorasExtraDobles += IIf(item.HorasExtraActuales >= mHorasTriplesPermitidas, mHorasTriplesPermitidas, item.HorasExtraActuales)
                        item.HorasExtraTriples += IIf(item.HorasExtraActuales >= mHorasTriplesPermitidas, item.HorasExtraActuales - mHorasTriplesPermitidas, 0)
                        If cTIEMPO_EXTRA.IsSemanaTrunca = False Then
                            ' mDatos comes back as [amount, exempt, taxable, accumulated exempt].
                            ' The exempt part is limited by the remaining weekly cap: if it
                            ' reaches the cap, only the cap is exempt and the cap drops to zero;
                            ' otherwise the cap shrinks by the exempt amount, with a floor of
                            ' zero.
                            mDatos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, item.HorasExtraDobles, 0, mDIAS, mACUMULADO, .Item("10").Exento_UMA)
                            .Item("10").Cap1 += item.HorasExtraDobles
                            .Item("10").Total += mDatos(0)
                            mACUMULADO += mDatos(3)  'acumulado del periodo
                            Dim mD_Exentos As Double
                            mD_Exentos = mDatos(1)
                            If mD_Exentos >= mHrs_DblesTplesPermitidas_decada Then
                                .Item("EX10").Total += mHrs_DblesTplesPermitidas_decada
                                .Item("PGR1").Total += mDatos(2)
                                .Item("10").Exento += mHrs_DblesTplesPermitidas_decada
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                mHrs_DblesTplesPermitidas_decada = 0
                            Else
                                .Item("EX10").Total += mDatos(1)
                                .Item("PGR1").Total += mDatos(2)
                                .Item("10").Exento += mDatos(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                mHrs_DblesTplesPermitidas_decada -= mDatos(1)
                                mHrs_DblesTplesPermitidas_decada = IIf(mHrs_DblesTplesPermitidas_decada <= 0, 0, mHrs_DblesTplesPermitidas_decada)
                            End If
                            ' Triple hours never get an exemption, so their whole amount is
                            ' taxable and also goes into "PGR1".
                            mDatos = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, item.HorasExtraTriples)
                            .Item("11").Cap1 += item.HorasExtraTriples
                            .Item("11").Total += mDatos(0)
                            .Item("PGR1").Total += mDatos(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            ' For holiday pay, mACUMULADO is replaced (not added to) by the
                            ' helper's slot 3, and only when there are holiday hours.
                            mDatos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, item.FestivoActual, 0, mDIAS, mACUMULADO, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += item.FestivoActual
                            .Item("17").Total += mDatos(0)
                            If item.FestivoActual > 0 Then mACUMULADO = mDatos(3)  'acumulado del periodo
                            mD_Exentos = mDatos(1)
                            ' And binds tighter than Or, so this reads: exempt ≥ cap, Or (cap > 0
                            ' And "17" total ≠ 0 And holiday hours > 0). For example, with a cap
                            ' of 500, an exempt value of 200 and 2 holiday hours, all 200 is
                            ' exempt and the cap becomes 0.
                            If mD_Exentos >= mHrs_DblesTplesPermitidas_decada Or mHrs_DblesTplesPermitidas_decada > 0 And .Item("17").Total <> 0 And item.FestivoActual > 0 Then
                                ' With cap left, the whole exempt value is taken and the cap is
                                ' used up. With no cap, nothing is exempted, and the cap is only
                                ' re-zeroed.
                                If mHrs_DblesTplesPermitidas_decada > 0 Then
                                    .Item("EX17").Total += mDatos(1)
                                    .Item("17").Exento += mDatos(1)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    mHrs_DblesTplesPermitidas_decada = 0
                                Else
                                    If .Item("17").Total <> 0 And mD_Exentos > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        mHrs_DblesTplesPermitidas_decada = 0
                                    End If
                                End If
                            Else
                                If mD_Exentos <> 0 Then
                                    .Item("EX17").Total += mD_Exentos
                                    .Item("17").Exento += mD_Exentos
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    mHrs_DblesTplesPermitidas_decada -= mD_Exentos
                                    mHrs_DblesTplesPermitidas_decada = IIf(mHrs_DblesTplesPermitidas_decada <= 0, 0, mHrs_DblesTplesPermitidas_decada)
                                Else
                                    If .Item("17").Total <> 0 And mD_Exentos > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        mHrs_DblesTplesPermitidas_decada = 0
                                    End If
                                End If
                            End If
                            'graba festivos
                            mDatos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, item.DescansoActuales, 0, mDIAS, mACUMULADO, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += item.DescansoActuales
                            .Item("18").Total += mDatos(0)
                            If item.DescansoActuales > 0 Then mACUMULADO = mDatos(3)  'acumulado del periodo
                            ' For rest days, the test against the cap uses slot 3 (accumulated),
                            ' but the middle branch adds and subtracts slot 1. When the cap is
                            ' already zero and the concept has a Total, the last branch keeps all
                            ' of it taxable.
                            mD_Exentos = mDatos(3)
                            If mD_Exentos >= mHrs_DblesTplesPermitidas_decada And mHrs_DblesTplesPermitidas_decada > 0 Then
                                .Item("EX18").Total += mHrs_DblesTplesPermitidas_decada
                                .Item("18").Exento += mHrs_DblesTplesPermitidas_decada
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mHrs_DblesTplesPermitidas_decada = 0
                            ElseIf mD_Exentos > 0 And mHrs_DblesTplesPermitidas_decada > 0 And mD_Exentos < mHrs_DblesTplesPermitidas_decada Then
                                .Item("EX18").Total += mDatos(1)
                                .Item("18").Exento += mDatos(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mHrs_DblesTplesPermitidas_decada -= mDatos(1)
                                mHrs_DblesTplesPermitidas_decada = IIf(mHrs_DblesTplesPermitidas_decada <= 0, 0, mHrs_DblesTplesPermitidas_decada)
                            ' The cap is set to zero here, so later concepts in the same week get
                            ' no exemption.
                            ElseIf .Item("18").Total <> 0 And mD_Exentos >= 0 Then
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                mHrs_DblesTplesPermitidas_decada = 0
                                'Descansos laborados y pagados
                            End If
                            ' Fixed hours use their own helper. Their exempt part is added to
                            ' "EX10", the same bucket as doubles, while Exento is recorded on
                            ' "10C". The same three-way cap rule as rest days follows.
                            mDatos = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, item.HorasExtra_fijas, 0, mDIAS, mACUMULADO, .Item("10C").Exento_UMA)
                            .Item("10C").Cap1 += item.HorasExtra_fijas
                            .Item("10C").Total += mDatos(0)
                            mACUMULADO += mDatos(1)  'acumulado del periodo
                            mD_Exentos = mDatos(1)

                            '****** MARZO_2024
                            If mD_Exentos >= mHrs_DblesTplesPermitidas_decada And mHrs_DblesTplesPermitidas_decada > 0 Then
                                .Item("EX10").Total += mHrs_DblesTplesPermitidas_decada
                                .Item("10C").Exento += mHrs_DblesTplesPermitidas_decada
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mHrs_DblesTplesPermitidas_decada = 0
                            ElseIf mD_Exentos > 0 And mHrs_DblesTplesPermitidas_decada > 0 And mD_Exentos < mHrs_DblesTplesPermitidas_decada Then
                                .Item("EX10").Total += mD_Exentos
                                .Item("10C").Exento += mD_Exentos
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mHrs_DblesTplesPermitidas_decada -= mDatos(1)
                                mHrs_DblesTplesPermitidas_decada = IIf(mHrs_DblesTplesPermitidas_decada <= 0, 0, mHrs_DblesTplesPermitidas_decada)
                            ElseIf .Item("10C").Total <> 0 And mD_Exentos >= 0 Then
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                mHrs_DblesTplesPermitidas_decada = 0
                            End If
                            mSemanaAnt = item.Semana
                        End If
                    Next
                    ' The exempt buckets are added to "EXEN" and not assigned, so "EXEN" has to
                    ' start this call with whatever earlier concepts put there.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple-time pay: (daily salary ÷ 8) × 3 × hours, placed in slot 0 and the taxable slot 2.
    ''' For example, a salary of 400 and 3 hours gives 450. With zero or negative hours, all slots
    ''' stay 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mDobles(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mDobles(0) = (.SueldoDiario / 8) * 3 * Horas
                    mDobles(2) = mDobles(0)
                    mDobles(2) = mDobles(0)
                End If

            End With
            Return mDobles
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double-time pay with its exemption. It returns [amount, exempt, taxable, accumulated
    ''' exempt]. Slot 3 lets the caller carry the exempt total across concepts, so the exemption
    ''' never goes past the cap.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim mDobles(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim mUMA_Diario As Double
                    mUMA_Diario = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim cUMAS As Double
                    Dim MExento As Double
                    ' The cap is 10 daily units for "Q" categories and 5 otherwise. For example, a
                    ' rate of 100 gives 500 or 1000.
                    cUMAS = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    MExento = mUMA_Diario * cUMAS
                    ' Amount = (daily salary ÷ 8) × 2 × hours. For example, 400 and 6 hours gives
                    ' 600. Above the minimum wage, half is exempt up to the cap, so 300 is exempt
                    ' and 300 is taxable.
                    mDobles(0) = (.SueldoDiario / 8) * 2 * Horas
                    ' Pay at or below the minimum wage is fully exempt, with nothing in the
                    ' taxable slot, until the cap below is reached.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mDobles(1) = mDobles(0)
                        mDobles(3) = mDobles(0)
                    ElseIf mDobles(0) / 2 <= MExento Then
                        mDobles(1) = mDobles(0) / 2
                        mDobles(2) = mDobles(0) / 2
                        mDobles(3) = mDobles(0) / 2
                    Else
                        mDobles(1) = MExento
                        mDobles(2) = mDobles(0) - MExento
                        mDobles(3) = MExento
                    End If
                    '********************************************************
                    If AcumEx + mDobles(3) > MExento Then
                        mDobles(1) = MExento - AcumEx
                        If mDobles(1) < 0 Then mDobles(1) = 0
                        mDobles(2) = mDobles(0) - mDobles(1)
                        mDobles(3) = MExento
                    Else
                        mDobles(3) = AcumEx + mDobles(3)
                    End If
                    '********************************************************
                End If
            End With
            Return mDobles
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed-hours variant of the double-time split. It uses the same array layout, but slot 3
    ''' holds only this call's exempt value, because AcumEx is not applied.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim mDobles(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim mUMA_Diario As Double
                    mUMA_Diario = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mDobleExento As Double
                    ' The cap is always 5 daily units, whatever the period category.
                    mDobleExento = mUMA_Diario * 5
                    ' The hourly rate divides by 7 instead of 8. For example, a salary of 350 and
                    ' 3 hours gives 300, so 150 is exempt and 150 is taxable when the cap is 500.
                    mDobles(0) = (.SueldoDiario / 7) * 2 * Horas
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mDobles(1) = mDobles(0)
                        mDobles(3) = mDobles(0)
                    ElseIf mDobles(0) / 2 <= mDobleExento Then
                        mDobles(1) = mDobles(0) / 2
                        mDobles(2) = mDobles(0) / 2
                        mDobles(3) = mDobles(0) / 2
                    Else
                        mDobles(1) = mDobleExento
                        mDobles(2) = mDobles(0) - mDobleExento
                        mDobles(3) = mDobleExento
                    End If
                End If
            End With
            Return mDobles
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
End Class
