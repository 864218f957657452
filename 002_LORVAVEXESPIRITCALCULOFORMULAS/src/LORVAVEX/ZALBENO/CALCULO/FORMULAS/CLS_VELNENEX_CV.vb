' Computes payroll earnings for one worker and period by reading and writing items of a shared
' concept collection keyed by codes such as "01", "03", "05", "10", "17" and "18". Each public
' routine builds an item's Total from captured values (Cap1 to Cap3) or from derived days and
' hours, then sets Exento and Gravado; all of them except salary and paternity leave also add the
' taxable part into the running PGR1 item. None of them returns a value, so their whole effect
' lies in the collection and the worker object. The overtime routine sums the overtime records and
' passes hours or days to three private helpers, which split an amount into exempt and taxable
' parts using gPARAMS02 limits; the exempt parts are gathered into EXEN. PGR1 and EXEN are only
' ever added to, so running a routine twice counts its amount twice.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO
#Region "Percepciones"
#Region "Salarios"
    ''' <summary>
    ''' Fills item 01 with the base salary. A captured Cap1 is taken as days at the daily wage and
    ''' also becomes the DVIG total. A captured Cap2 is taken as hours. A capture with both values
    ''' zero clears the amount. When nothing is captured, the days come from DVIG: for example, DVIG
    ''' 7 at a wage of 300 gives Cap1 7 and Total 2100. Any exception is shown in a message box and
    ''' the calculation goes on with whatever values were already written.
    ''' </summary>
    Public Function p_01_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, modo As String)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("01").Capturado Then
                            If .Item("01").Cap1 <> 0 Then 'Se capturaron dias trabajados
                                .Item("DVIG").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ElseIf .Item("01").Cap2 <> 0 Then 'Se capturaron horaas trabajadas
                                ' The Cap2 value holds hours, paid at the daily wage divided
                                ' by 8.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        Else
                            ' A captured DVIG is used directly as the day count, and the kardex is
                            ' not consulted.
                            If .Item("DVIG").Capturado Then 'Se estan capturando Vigencias (DVIG) de movimiento
                                .Item("01").Cap1 = .Item("DVIG").Total
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            Else
                                ' Cap1 gets the DVIG days before the branch below, so the item
                                ' shows that count whichever way the amount is computed.
                                .Item("01").Cap1 = .Item("DVIG").Total
                                mTRABAJADOR.LoadKardexBasico()
                                ' VB's And evaluates both sides, so the validation call runs even
                                ' when modo is not "N". The amount comes from vig_sueldo_diario,
                                ' read right after the
                                ' MovimientoEnPeriodoActualVigenciasSueldoDiario call, only in
                                ' mode N with a true check.
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                    ' In this path Total is vig_sueldo_diario as it stands and is
                                    ' not multiplied by Cap1.
                                    .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                End If
                            End If
                        End If
                        ' No part of the salary is exempt, so Gravado always equals Total.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays paternity-leave days into item 02P. The worker's daily wage is the only worker value it
    ''' reads.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' A captured Cap1 holds the days; otherwise the days come from DPXP. Either way they
            ' are paid at the daily wage. For example, 5 days at 300 gives 1500.
            With mCONCEPTOS.Item("02P")
                If .Capturado Then 'Se capturaron dias de permiso de paternidad

                    ' A capture with Cap1 zero sets Total to zero even when DPXP holds days, so a
                    ' capture overrides the DPXP count.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario  'Se capturaron dias pendientes
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 is overwritten with the DPXP days so that the item shows the days it
                    ' was paid for.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total  'No se capturaron dias pendientes

                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                ' The whole amount is taxable. Unlike most routines here, nothing is added to
                ' PGR1.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero value among Cap1, Cap2 and Cap3 becomes the total. For example, Cap1 0,
    ''' Cap2 500 and Cap3 800 give 500. If all three are zero, Total keeps whatever it already held,
    ''' and that value is still added to PGR1 below.
    ''' </summary>
    Public Function p_03_BONIFICACION_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 is a running sum that several routines add to. It is never reset here.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on the same item 03 with the same steps as p_03_BONIFICACION_ANUAL_, so running both
    ''' adds item 03's total to PGR1 twice and leaves Exento and Gravado as the second run sets
    ''' them.
    ''' </summary>
    Public Function p_03_COMISIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured rooms in Cap1 are priced at the gPARAMS02.CuartosExtras rate: 3 rooms at a rate of
    ''' 150 give 450. Without a capture, or with Cap1 zero, Total keeps its earlier value and that
    ''' value is still added to PGR1.
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A capture copies Cap1 into Total unchanged, zero included. When nothing is captured, the
    ''' earlier total is kept and added to PGR1.
    ''' </summary>
    Public Function p_04A_BINIFICACION_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Ausentismos"
    ''' <summary>
    ''' Pays pending days into item 05, using DPEND as the day count. Captured days take precedence.
    ''' Otherwise days are derived only for a worker with no earnings in the previous period whose
    ''' last movement was "A" or "R".
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPEND").Capturado Then 'Se capturaron dias pendientes
                    ' A capture with Cap1 zero matches neither branch, so items DPEND and 05 keep
                    ' their prior values.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    ' The last movement must fall inside the previous period's dates. Otherwise no
                    ' days are derived.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' DateDiff with DayOfYear counts whole days from the movement date to the
                        ' current period's start. A movement on the 10th and a period starting on
                        ' the 16th give 6 days, and at a wage of 300 that is 1800.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Horas Extras"
    ''' <summary>
    ''' Prices overtime (item 10 double, item 11 triple), holiday work (17) and rest-day work (18)
    ''' from the overtime records. It sums the records, picks an exemption factor, then takes either
    ''' the current-period or the previous-period figures depending on IsSemanaTrunca. Each helper
    ''' returns an array of total, exempt and taxable amounts. Exempt parts go to EX10, EX17 and
    ''' EX18 and finally to EXEN, and taxable parts go to PGR1. With no record collection it exits
    ''' before touching any item.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Dim m01 As Double, m02 As Double, m03 As Double
        Dim m04 As Double, m05 As Double, m06 As Double
        Dim mHr() As Double, mHrT() As Double
        Dim TEX As CLS_TIEMPoEXTRA, TSM As CLS_TIEMPoEXTRA
        Dim Hrs As Double
        Dim mHrD() As Double
        Dim HorasExentas As Integer, TipoFactor As Double
        Dim LimiteDobles As Integer
        Dim mHrF() As Double
        Dim Cap11 As Double
        Try
            With mCONCEPTOS
                ' Any captured Cap1 of item 11 is saved first, because the reset below clears item
                ' 11.
                Cap11 = IIf(.Item("11").Capturado, .Item("11").Cap1, 0)
                .Item("10").Cap1 = 0 : .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Cap1 = 0 : .Item("11").Total = 0
                .Item("BIMS").Total = 0
                TEX = New CLS_TIEMPoEXTRA
                ' Every record's day and hour counts are summed into TEX. ClavePeriodo and Semana
                ' end up holding the last record's values.
                For Each TSM In mCONCEPTOSHrs
                    With TEX
                        .DescansoActuales += TSM.DescansoActuales
                        .DescansoAnteriores += TSM.DescansoAnteriores
                        .DescansoTotal += TSM.DescansoTotal
                        .FestivoActual += TSM.FestivoActual
                        .FestivoAnteriores += TSM.FestivoAnteriores
                        .FestivoTotal += TSM.FestivoTotal
                        .HorasExtraActuales += TSM.HorasExtraActuales
                        .HorasExtraAnteriores += TSM.HorasExtraAnteriores
                        .HorasExtraTotales += TSM.HorasExtraTotales
                        .ClavePeriodo = TSM.ClavePeriodo
                        ' TEX.Total is borrowed as a counter of week changes: it grows by one each
                        ' time a record's week differs from the week held before it.
                        .Total += IIf(.Semana <> TSM.Semana, 1, 0)
                        .Semana = TSM.Semana
                    End With
                Next
                m01 = 0

                ' The first 18 hours are priced at double, and any excess goes to triple.
                LimiteDobles = 18

                ' Any counted week change gives a factor of 2, which doubles the exemption limit
                ' in the double-time helper. Otherwise the factor is 1. The counter is then
                ' cleared.
                TipoFactor = IIf(TEX.Total > 0, 2, 1)

                TEX.Total = 0
                If Not TEX.IsSemanaTrunca Then
                    If TEX.HorasExtraActuales > LimiteDobles Then
                        Hrs = LimiteDobles
                        ' The first 18 current hours at double: the total goes to item 10, the
                        ' exempt part to EX10 and item 10's Exento, and the taxable part to PGR1.
                        mHr = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs, 0, CInt(TipoFactor), .Item("10").Exento_UMA)
                        With .Item("10")
                            .Cap1 += Hrs
                            .Total += mHr(0)
                        End With
                        .Item("EX10").Total += mHr(1)
                        .Item("PGR1").Total += mHr(2)
                        With .Item("10")
                            .Exento += mHr(1)
                            .Gravado = .Total - .Exento
                        End With

                        ' The hours above 18 go to triple time. For example, 22 hours give 18 at
                        ' double and 4 at triple.
                        Hrs = TEX.HorasExtraActuales - LimiteDobles
                        If Not Cap11 = 0 Then Hrs = Cap11

                        ' When hours were captured in item 11, they replace the computed
                        ' excess.
                        mHrT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hrs)
                        ' Triple-time pay is fully taxable, so item 11's Exento is zero and its
                        ' whole amount is added to PGR1.
                        With .Item("11")
                            .Cap1 += Hrs
                            .Total += mHrT(0)
                        End With
                        .Item("PGR1").Total += mHrT(2)
                        With .Item("11")
                            .Exento = 0
                            .Gravado = .Total - .Exento
                        End With
                    Else
                        ' At 18 hours or fewer, all of them are priced at double.
                        Hrs = TEX.HorasExtraActuales
                        mHr = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs, 0, CInt(TipoFactor), .Item("10").Exento_UMA)
                        With .Item("10")
                            .Cap1 += Hrs
                            .Total += mHr(0)
                        End With
                        .Item("EX10").Total += mHr(1)
                        .Item("PGR1").Total += mHr(2)
                        With .Item("10")
                            .Exento += mHr(1)
                            .Gravado = .Total - .Exento
                        End With

                        ' Triple time appears in this branch only when hours were captured in item
                        ' 11.
                        If Not Cap11 = 0 Then
                            Hrs = Cap11

                            mHrT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hrs)
                            With .Item("11")
                                .Cap1 += Hrs
                                .Total += mHrT(0)
                            End With
                            .Item("PGR1").Total += mHrT(2)
                            With .Item("11")
                                .Exento = 0
                                .Gravado = .Total - .Exento
                            End With
                        End If
                    End If

                    ' A nonzero Cap2 on item 17 is a captured amount used as the total. The exempt
                    ' part is still computed from the current holiday days, and Cap1 is not
                    ' changed.
                    If Not .Item("17").Cap2 = 0 Then
                        Hrs = TEX.FestivoActual
                        mHrF = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Hrs, mHr(1), TipoFactor, .Item("17").Exento_UMA)
                        .Item("17").Total = .Item("17").Cap2

                        .Item("EX17").Total += mHrF(1)
                        .Item("PGR1").Total = .Item("PGR1").Total + mHrF(2)
                        With .Item("17")
                            .Exento += mHrF(1)
                            .Gravado = .Total - .Exento
                        End With
                    Else
                        ' Without a captured amount, the holiday days are priced by SUB_FESTIVO_.
                        ' The helper works out its own exemption factor from the day count.
                        Hrs = TEX.FestivoActual
                        mHrF = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Hrs, mHr(1), TipoFactor, .Item("17").Exento_UMA)

                        With .Item("17")
                            .Cap1 += Hrs
                            .Total += mHrF(0)
                        End With
                        .Item("EX17").Total += mHrF(1)
                        .Item("PGR1").Total += mHrF(2)
                        With .Item("17")
                            .Exento += mHrF(1)
                            .Gravado = .Total - .Exento
                        End With
                    End If
                    ' Rest-day work uses the current rest days. It is priced by SUB_DESCANSO_ at
                    ' double the daily wage per day.
                    Hrs = TEX.DescansoActuales

                    mHrD = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Hrs, mHr(1) + mHrF(1), TipoFactor, .Item("18").Exento_UMA)
                    With .Item("18")
                        .Cap1 += Hrs
                        .Total += mHrD(0)
                    End With
                    .Item("EX18").Total += mHrD(1)
                    .Item("PGR1").Total += mHrD(2)
                    With .Item("18")
                        .Exento += mHrD(1)
                        .Gravado = .Total - .Exento
                    End With
                Else
                    ' In this branch the previous-period counts are used. Each helper is called
                    ' twice: the first result is kept in m01 to m03 and passed as the earlier
                    ' amount to a second call, and only the second result is posted.
                    If TEX.HorasExtraAnteriores > LimiteDobles Then
                        Hrs = LimiteDobles
                        mHr = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs, 0, CInt(TipoFactor), .Item("10").Exento_UMA)
                        m01 = mHr(0) : m02 = mHr(1) : m03 = mHr(2)
                        mHr = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs, m02, CInt(TipoFactor), .Item("10").Exento_UMA)
                        With .Item("10")
                            .Cap1 += Hrs
                            .Total += mHr(0)
                        End With
                        .Item("EX10").Total += mHr(1)
                        .Item("PGR1").Total += mHr(2)

                        ' The previous-period hours above 18 are priced at triple time, and the
                        ' result is kept in m04 to m06.
                        Hrs = TEX.HorasExtraAnteriores - LimiteDobles
                        mHrT = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hrs)
                        m04 = mHrT(0) : m05 = mHrT(1) : m06 = mHrT(2)
                    Else
                        Hrs = TEX.HorasExtraAnteriores
                        mHr = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs, 0, CInt(TipoFactor), .Item("10").Exento_UMA)
                        m01 = mHr(0) : m02 = mHr(1) : m03 = mHr(2)
                        mHr = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs, m02, CInt(TipoFactor), .Item("10").Exento_UMA)
                        With .Item("10")
                            .Cap1 += Hrs
                            .Total += mHr(0)
                        End With
                        .Item("EX10").Total += mHr(1)
                        .Item("PGR1").Total += mHr(2)
                    End If

                    ' A captured Cap2 on item 17 becomes its total, and no exempt part is computed
                    ' for it here.
                    If Not .Item("17").Cap2 = 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    Else
                        Hrs = TEX.FestivoAnteriores
                        mHrF = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Hrs, mHr(1), TipoFactor, .Item("17").Exento_UMA)
                        m01 = mHrF(0) : m02 = mHrF(1) : m03 = mHrF(2)
                        mHrF = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Hrs, m01, TipoFactor, .Item("17").Exento_UMA)
                        With .Item("17")
                            .Cap1 += Hrs
                            .Total += mHrF(0)
                        End With
                        .Item("EX17").Total += mHrF(1)
                        .Item("PGR1").Total += mHrF(2)
                    End If

                    Hrs = TEX.DescansoAnteriores
                    ' The rest days of the previous period are priced the same way, with the first
                    ' result's total passed into the second call.
                    mHrD = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Hrs, mHr(1) + mHrF(1), TipoFactor, .Item("18").Exento_UMA)
                    m01 = mHrD(0) : m02 = mHrD(1) : m03 = mHrD(2)
                    mHrD = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Hrs, m01, TipoFactor, .Item("18").Exento_UMA)
                    With .Item("18")
                        .Cap1 += Hrs
                        .Total += mHrD(0)
                    End With
                    .Item("EX18").Total += mHrD(1)
                    .Item("PGR1").Total += mHrD(2)
                End If
                ' EXEN collects the exempt amounts of overtime, holiday and rest-day work on top
                ' of what it already held.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices triple-time hours at three eighths of the daily wage per hour: a wage of 400 and 4
    ''' hours give 600. The whole amount is returned as taxable in index 2, and index 1 stays zero.
    ''' Zero or negative hours return all zeros. After an exception the message is shown and Nothing
    ''' is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        With mTRABAJADOR
            Dim mHr(3) As Double
            Try
                If Horas > 0 Then
                    mHr(0) = .SueldoDiario / 8 * 3 * Horas
                    mHr(2) = mHr(0)
                    mHr(2) = mHr(0)
                End If
                Return mHr
            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Prices double-time hours at a quarter of the daily wage per hour and splits the amount into
    ''' exempt (index 1) and taxable (index 2). The exemption base is the daily UMA or the minimum
    ''' wage, chosen by ExentoUMA, and the limit is that base times 5 times nExentos. Zero or
    ''' negative hours return all zeros, and after an exception Nothing is returned.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, ExentoUMA As Boolean) As Double()
        With mPERIODO
            With mTRABAJADOR
                Dim mHr(3) As Double
                Dim Exento As Double, Limite As Double
                Try
                    If Horas > 0 Then
                        Exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Limite = Exento * 5 * nExentos
                        mHr(0) = .SueldoDiario / 8 * 2 * Horas
                        ' A wage at or below the minimum wage makes the whole amount exempt, with
                        ' a taxable part of zero. This test always uses the minimum wage, even
                        ' when the limit is based on UMA.
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mHr(1) = mHr(0)
                        Else

                            ' Otherwise half the amount is exempt, capped at the limit. Example: a
                            ' wage of 800 and 10 hours give 2000, and half is 1000. With a base of
                            ' 100 and factor 1 the limit is 500, so 500 is exempt and 1500
                            ' taxable.
                            If mHr(0) / 2 <= Limite Then
                                mHr(1) = mHr(0) / 2
                                mHr(2) = mHr(0) / 2
                            Else
                                mHr(1) = Limite
                                mHr(2) = mHr(0) - Limite
                            End If
                        End If
                    End If
                    Return mHr
                Catch ex As Exception
                    MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
                End Try
            End With
        End With
    End Function
    ''' <summary>
    ''' Same split as the double-time helper, but it prices days at twice the full daily wage. At a
    ''' wage of 300, one day gives 600: 300 is exempt if the limit allows it, and the rest is
    ''' taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, ExentoUMA As Boolean) As Double()
        With mPERIODO
            With mTRABAJADOR
                Dim mHr(3) As Double
                Dim Exento As Double, Limite As Double
                Try
                    If Dias > 0 Then
                        Exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Limite = Exento * 5 * nExentos
                        mHr(0) = .SueldoDiario * 2 * Dias
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mHr(1) = mHr(0)
                        Else

                            If mHr(0) / 2 <= Limite Then
                                mHr(1) = mHr(0) / 2
                                mHr(2) = mHr(0) / 2
                            Else
                                mHr(1) = Limite
                                mHr(2) = mHr(0) - Limite
                            End If
                        End If
                    End If
                    Return mHr
                Catch ex As Exception
                    MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
                End Try
            End With
        End With
    End Function


    ''' <summary>
    ''' Prices holiday days at twice the daily wage, with the same exempt and taxable split as the
    ''' other helpers. The factor passed in is replaced by the day count rounded up, so each started
    ''' day adds one limit.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, ExentoUMA As Boolean) As Double()
        With mPERIODO
            With mTRABAJADOR
                Dim mHr(3) As Double
                Dim Exento As Double, Limite As Double
                Try
                    If Dias > 0 Then
                        Exento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Rounds the days up: 1.5 gives 2 and 2 stays 2. With a base of 100, 1.5
                        ' days give a limit of 1000. At a wage of 400 the amount is 1200, and its
                        ' half, 600, fits under the limit, so 600 is exempt and 600 taxable.
                        nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))

                        Limite = Exento * 5 * nExentos
                        mHr(0) = .SueldoDiario * 2 * Dias
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mHr(1) = mHr(0)
                        Else

                            If mHr(0) / 2 <= Limite Then
                                mHr(1) = mHr(0) / 2
                                mHr(2) = mHr(0) / 2
                            Else
                                mHr(1) = Limite
                                mHr(2) = mHr(0) - Limite
                            End If
                        End If
                    End If
                    Return mHr
                Catch ex As Exception
                    MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
                End Try
            End With
        End With
    End Function
#End Region
#End Region
End Class
End Namespace
