' Computes the perception concepts of one worker for one pay period by reading and writing entries
' of a concept collection keyed by codes such as "01", "DVIG", "PGR1" and "EXEN". Most p_ methods
' use the captured values Cap1, Cap2 or Cap3 when present and otherwise derive the amount from the
' worker's daily salary and day counts held in other concepts. They then set Exento, set Gravado
' as Total minus Exento, and in most cases add the result into the "PGR1" accumulator. The
' collection is shared state: the salary method reads "DVIG" and the seventh-day method enlarges
' it, so their call order changes results. The overtime method groups time records by week and
' calls private helpers that return arrays of total, exempt and taxed amounts, which feed the EX
' concepts and finally "EXEN". Each method catches its own errors and shows them in a message box,
' so a failure leaves the collection partly updated while the method returns normally.
#Region "IMPORTS"
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_PROCNOM
Imports LORVAVEX.ESPIRIT.MOD_COMPUTOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
#End Region
Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO


#Region "METODOS"

#Region "PERCEPCIONES"
#Region "P01 SUELDO"
    ''' <summary>
    ''' Captured entries take precedence. A nonzero Cap1 is a day count: it is copied into "DVIG"
    ''' and multiplied by the daily salary. Otherwise a nonzero Cap2 is taken as the amount itself.
    ''' For example, Cap1 = 7 with SueldoDiario = 300 gives DVIG 7 and Total 2100.
    ''' </summary>
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR  '.. Trabajador 
                With mCONCEPTOS  '.. Conceptos
                    With mPERIODO  '.. Periodo
                        If mCONCEPTOS("01").Capturado Then
                            If mCONCEPTOS("01").Cap1 <> 0 Then  'APLICADO MOV 10
                                mCONCEPTOS("DVIG").Total = mCONCEPTOS("01").Cap1
                                mCONCEPTOS("01").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1)
                            Else
                                If mCONCEPTOS("01").Cap2 <> 0 Then
                                    ' Cap2 is a money amount, not days, so "DVIG" is left
                                    ' unchanged in this branch.
                                    mCONCEPTOS("01").Total = mCONCEPTOS("01").Cap2
                                Else
                                    mCONCEPTOS("01").Total = 0
                                End If
                            End If
                        Else  ' NO capturado
                            ' Cap1 is overwritten with the "DVIG" day count, so "DVIG" must
                            ' already hold the valid days before this method runs.
                            mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total   'Dias vigentes
                            ' With a salary movement inside the period, DiasMovimiento days are
                            ' paid at the new daily salary and the remaining DVIG days at
                            ' SalarioAnterior. For example, DVIG 7, DiasMovimiento 3, SueldoDiario
                            ' 350 and SalarioAnterior 300 give 1050 + 1200 = 2250.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, .FechaInicial, .FechaFinal) Then
                                Dim SAct As Double = mTRABAJADOR.SueldoDiario * mTRABAJADOR.DiasMovimiento
                                Dim SMontoAnt As Double = (mTRABAJADOR.SalarioAnterior * (mCONCEPTOS("DVIG").Total - mTRABAJADOR.DiasMovimiento))
                                mCONCEPTOS("01").Total = SAct + SMontoAnt
                            Else
                                mCONCEPTOS("01").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS("DVIG").Total)
                            End If
                        End If
                        ' Salary is wholly taxable: Exento is forced to 0, so Gravado equals
                        ' Total.
                        mCONCEPTOS("01").Exento = 0
                        mCONCEPTOS("01").Gravado = mCONCEPTOS("01").Total - mCONCEPTOS("01").Exento
                        '.. ACUMULANDO PERCEPCION GRAVADA (MOV. 10)
                        With mCONCEPTOS("PGR1")
                            ' "PGR1" is only ever added to here and never reset. It must start at
                            ' zero for the run, and each perception must be computed once, or its
                            ' amount is counted twice.
                            .Total += mCONCEPTOS("01").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' Any exception is reported in a message box and swallowed; values already written to
            ' the collection stay as they are.
            System.Windows.Forms.MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P02 SEPTIMO DIA"
    ''' <summary>
    ''' When captured, Cap1 days take precedence and are paid at the daily salary; otherwise Cap2,
    ''' then Cap3, is used as a direct amount; if all three are zero the Total is 0.
    ''' </summary>
    Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Captured days are added to "DVIG" so later readers of the valid-day
                        ' count include them; Cap2 or Cap3 amounts add no days.
                        With mCONCEPTOS("DVIG") : .Total += mCONCEPTOS("02").Cap1 : End With
                    Else : If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else : If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    Dim vD As Object = mCONCEPTOS("DVIG").Total
                    ' Uncaptured days are about one sixth of the valid days. DVIG 6 gives Cap1 ≈
                    ' 1, Total ≈ one daily salary, and DVIG becomes ≈ 7. Because "DVIG" grows
                    ' here, running p_01_Sueldo afterwards would pay salary on the enlarged count.
                    ' vD is declared Object, so the product is late bound.
                    .Cap1 = vD * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    With mCONCEPTOS("DVIG")
                        .Total += mCONCEPTOS("02").Cap1
                    End With
                End If
                With mCONCEPTOS("02")
                    .Exento = 0
                    ' Exento of 0 makes the whole seventh-day amount taxable.
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
#End Region
#Region "02P Permiso Paternidad"
    ''' <summary>
    ''' A captured Cap1 is taken as a money amount rather than days. When the entry is not captured,
    ''' the days come from "DPXP" and are multiplied by the daily salary; for example, 5 days at 300
    ''' gives 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P03 COMISIONES"
    ''' <summary>
    ''' There is no Capturado check. The first nonzero of Cap1, Cap2 and Cap3 becomes Total. When
    ''' all three are zero, Total keeps whatever value it already had, and that value is still added
    ''' into "PGR1".
    ''' </summary>
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                Else
                    If .Item("03").Cap2 <> 0 Then
                        .Item("03").Total = .Item("03").Cap2
                    Else
                        If .Item("03").Cap3 <> 0 Then .Item("03").Total = .Item("03").Cap3
                    End If
                End If
                With .Item("PGR1") : .Total += mCONCEPTOS("03").Total : End With
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P04 Cuartos Extras"
    ''' <summary>
    ''' Only captured entries are recalculated, as Cap1 units times the gPARAMS02.CuartosExtras
    ''' value plus the Cap2 amount; for example, 4 × 50 + 100 = 300. Uncaptured entries keep their
    ''' existing Total, which is still added to "PGR1".
    ''' </summary>
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras + .Item("04").Cap2
                With .Item("PGR1") : .Total += mCONCEPTOS("04").Total : End With
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P05 DIAS PENDIENTES"
    ''' <summary>
    ''' Pending days are paid at the current daily salary and recorded both as the Total of "DPEND"
    ''' and as Cap1 of "05".
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' "DPEND" is reset so it reflects only this run. "05" is not reset, so its Total
                ' keeps any earlier value when neither branch below applies.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado Then
                    ' A captured entry whose Cap1 is zero sets nothing, which leaves "05"
                    ' untouched.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf (mTRABAJADOR.PercPeriodoAnt = 0) And ((mTRABAJADOR.UltimoMovimiento = "A") Or (mTRABAJADOR.UltimoMovimiento = "R")) Then
                    ' The movement must fall inside the previous period. The days counted run from
                    ' the movement date up to the start of the current period; for example, a
                    ' movement on day 3 with the period starting on day 10 gives 7 days. DateDiff
                    ' with DayOfYear counts calendar days like DateInterval.Day.
                    If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt) And (mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                With .Item("PGR1") : .Total += mCONCEPTOS("05").Total : End With

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P06 DESTAJOS"
    ''' <summary>
    ''' Uses the same priority as commissions: the first nonzero of Cap1, Cap2 and Cap3 becomes
    ''' Total, and Total is left unchanged when all three are zero.
    ''' </summary>
    Public Function p_06_Destajos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                Else
                    If .Item("06").Cap2 <> 0 Then
                        .Item("06").Total = .Item("06").Cap2
                    Else
                        If .Item("06").Cap3 <> 0 Then .Item("06").Total = .Item("06").Cap3
                    End If
                End If
                With .Item("PGR1") : .Total += mCONCEPTOS("06").Total : End With
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P07 NIVELACION DE PUESTO"
    ''' <summary>
    ''' Only a captured entry sets Total, taken from Cap1; otherwise the prior Total is what gets
    ''' added to "PGR1".
    ''' </summary>
    Public Function p_07_NivelacionPuesto(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1
                With .Item("PGR1") : .Total = .Total + mCONCEPTOS("07").Total : End With
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P08 DESCUENTO DE DESPENSA"
    ''' <summary>
    ''' A captured Cap1 becomes Total as an amount; an uncaptured entry keeps its prior Total, and
    ''' that Total is still accumulated into "PGR1" as fully taxable.
    ''' </summary>
    Public Function p_08_DescDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1
                With .Item("PGR1") : .Total += mCONCEPTOS("08").Total : End With
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P10 HORAS EXTRAS"
    ''' <summary>
    ''' Builds overtime, holiday and rest-day pay week by week from the time records. It exits
    ''' immediately when no record collection is given.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mCONCEPTOS
                ' Only "10", "EX10" and "11" are zeroed here. "17", "18", "EX17", "EX18", "EXEN",
                ' every Cap1, and the Exento of "10", "17" and "18" are accumulated with += and
                ' must start at zero.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0

                ' bSemana starts at 0 and holds the week of the previous record.
                Dim bSemana As Integer
                Dim CPTE As CLS_TIEMPoEXTRA
                Dim CPTE_COL As New CLS_TIEMPoEXTRA_COLLECTION
                For Each CPTEm As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    ' Grouping compares each record only with the one before it, so records of the
                    ' same week must be contiguous. A change of week starts a new accumulator
                    ' keyed by the week number as text; otherwise the existing accumulator is
                    ' fetched from CPTE_COL.
                    If CPTEm.Semana <> bSemana Then
                        CPTE = New CLS_TIEMPoEXTRA
                        CPTE.ClaveConcepto = CPTEm.Semana.ToString
                    Else
                        CPTE = CPTE_COL(CPTEm.Semana.ToString)
                    End If
                    With CPTE
                        '_______DESCANSOS_______
                        .DescansoActuales += CPTEm.DescansoActuales
                        .DescansoAnteriores += CPTEm.DescansoAnteriores
                        .DescansoTotal += CPTEm.DescansoTotal
                        '_______FESTIVOS_______
                        .FestivoActual += CPTEm.FestivoActual
                        .FestivoAnteriores += CPTEm.FestivoAnteriores
                        .FestivoTotal += CPTEm.FestivoTotal
                        '_______HORAS EXTRAS_______
                        .HorasExtraActuales += CPTEm.HorasExtraActuales
                        .HorasExtraAnteriores += CPTEm.HorasExtraAnteriores
                        .HorasExtraTotales += CPTEm.HorasExtraTotales

                        ' ClavePeriodo and Semana take the values of the last record seen for the
                        ' week.
                        .ClavePeriodo = CPTEm.ClavePeriodo
                        .Semana = CPTEm.Semana
                    End With
                    CPTE_COL.Add(CPTE)
                    bSemana = CPTEm.Semana
                Next
                '-------- POR CADA SEMANA
                For Each CPTEm As CLS_TIEMPoEXTRA In CPTE_COL
                    ' NESPECIE is passed as an exemption multiplier of 1 to the double-time and
                    ' rest-day helpers.
                    Dim NEXENTOS As Integer = 9
                    Dim NESPECIE As Double = 1
                    '_____HORAS EXTRAS (P01)
                    With CPTEm
                        ' For each week the first 9 hours are double and the rest triple. For
                        ' example, 12 hours give 9 double and 3 triple, and 6 hours give 6 double
                        ' and 0 triple.
                        .HorasExtraDobles += IIf(CPTEm.HorasExtraActuales >= 9, 9, CPTEm.HorasExtraActuales)
                        .HorasExtraTriples += IIf(CPTEm.HorasExtraActuales >= 9, CPTEm.HorasExtraActuales - 9, 0)

                        ' Everything below, including holidays and rest days, is skipped when
                        ' IsSemanaTrunca is True.
                        If Not CPTE.IsSemanaTrunca Then
                            ' The helper returns the total in index 0, the exempt part in index 1
                            ' and the taxed part in index 2. Only the taxed part enters "PGR1";
                            ' the exempt part goes to "EX10" and to Exento.
                            Dim aWHorasExtras() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, CPTEm.HorasExtraDobles, 0, NESPECIE)

                            With mCONCEPTOS("10")
                                .Cap1 += CPTEm.HorasExtraDobles
                                .Total += aWHorasExtras(0)
                            End With
                            With mCONCEPTOS("EX10")
                                .Total += aWHorasExtras(1)
                            End With
                            With mCONCEPTOS("PGR1")
                                .Total += aWHorasExtras(2)
                            End With

                            mCONCEPTOS("10").Exento += aWHorasExtras(1)
                            mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento

                            '..HORAS EXTRAS TRIPLES (P02)
                            Dim aWHorasExtrasTriples() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, CPTEm.HorasExtraTriples)
                            ' Triple hours get no exemption. Index 1 stays 0, so the full amount
                            ' goes to "PGR1" and the Exento of "11" is 0.
                            With mCONCEPTOS("11")
                                .Cap1 += CPTEm.HorasExtraTriples
                                .Total += aWHorasExtrasTriples(0)
                            End With
                            With mCONCEPTOS("PGR1")
                                .Total += aWHorasExtrasTriples(2)
                            End With
                            mCONCEPTOS("11").Exento = 0
                            mCONCEPTOS("11").Gravado = mCONCEPTOS("11").Total - mCONCEPTOS("11").Exento

                            '.. (P17)DiasFestivos
                            Dim aWFestivo() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, CPTEm.FestivoActual, 0, NESPECIE)

                            ' Holiday days go through SUB_FESTIVO_, whose exemption cap scales
                            ' with the days rounded up. It uses the same total/exempt/taxed index
                            ' layout as overtime.
                            With mCONCEPTOS("17")
                                .Cap1 += CPTEm.FestivoActual
                                .Total += aWFestivo(0)
                            End With
                            With mCONCEPTOS("EX17")
                                .Total += aWFestivo(1)
                            End With
                            With mCONCEPTOS("PGR1")
                                .Total += aWFestivo(2)
                            End With
                            mCONCEPTOS("17").Exento += aWFestivo(1)
                            mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento

                            '.. (P18) Descanso
                            Dim aWhorasExtrasDomingos() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, CPTEm.DescansoActuales, 0, NESPECIE)

                            ' Rest days are paid at double the daily salary per day through
                            ' SUB_DESCANSO_. The exempt share goes to "EX18" and only the taxed
                            ' share goes to "PGR1".
                            With mCONCEPTOS("18")
                                .Cap1 += CPTEm.DescansoActuales
                                .Total += aWhorasExtrasDomingos(0)
                            End With
                            With mCONCEPTOS("EX18")
                                .Total += aWhorasExtrasDomingos(1)
                            End With
                            With mCONCEPTOS("PGR1")
                                .Total += aWhorasExtrasDomingos(2)
                            End With
                            mCONCEPTOS("18").Exento += aWhorasExtrasDomingos(1)
                            mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                        End If
                    End With
                Next

                ' After all weeks, the exempt totals of overtime, holidays and rest days are added
                ' into "EXEN" once. "EX10", "EX17" and "EX18" must therefore be complete before
                ' these lines run.
                With mCONCEPTOS("EXEN") : .Total += mCONCEPTOS("EX10").Total : End With
                With mCONCEPTOS("EXEN") : .Total += mCONCEPTOS("EX17").Total : End With
                With mCONCEPTOS("EXEN") : .Total += mCONCEPTOS("EX18").Total : End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Triple-time pay is the daily salary divided by 8 hours, times 3, for each hour. For example,
    ''' SueldoDiario 400 and 3 hours give 50 × 3 × 3 = 450. Index 1 (exempt) stays 0, so index 2
    ''' holds the whole amount as taxed; zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        ' Dim aW(3) creates four elements, indices 0 to 3; index 3 is never written.
        Dim aW(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    aW(0) = .SueldoDiario / 8 * 3 * Horas
                    aW(2) = aW(0)
                    '_MONTOS
                    aW(2) = aW(0) '.. HORAS EXTRAS.TRIPLES
                End If
            End With
            Return aW
        Catch ex As Exception
            ' After the message the function ends without a Return, so it yields Nothing and the
            ' caller's array access raises into the caller's own Catch.
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double-time pay is the daily salary divided by 8, times 2, for each hour. If the salary is
    ''' at most the minimum from GetSalarioMinimo_, the whole amount is exempt and index 2 stays 0.
    ''' Otherwise half is exempt, up to five minimums times nExentos. For example, salary 400, 9
    ''' hours, minimum 200 and nExentos 1 give a total of 900; half is 450, under the 1000 cap, so
    ''' 450 is exempt and 450 taxed. With a minimum of 80 the cap is 400, so 400 is exempt and 500
    ''' taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer) As Double()
        Dim aW(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    ' Zero or negative hours leave all indices at 0.
                    If Horas > 0 Then '.. HORAS EXTRAS.DOBLES
                        Dim MonAnualSM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim MontoExento As Double = MonAnualSM * 5 * nExentos
                        aW(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        '_MONTOS
                        If mTRABAJADOR.SueldoDiario <= MonAnualSM Then
                            aW(1) = aW(0)
                        Else
                            If ((aW(0) / 2)) <= MontoExento Then
                                aW(1) = (aW(0) / 2)
                                aW(2) = aW(0) / 2
                            Else
                                aW(1) = MontoExento
                                aW(2) = aW(0) - MontoExento
                            End If
                        End If
                    End If
                End With
            End With
            Return aW
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is two daily salaries per day; for example, 1.5 days at 300 gives 900. It is
    ''' split into exempt and taxed parts exactly like double time, with a cap of five minimums
    ''' times the nExentos passed in.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double) As Double()
        Dim aW(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then '.. DESCANSO
                        Dim MonAnualSM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim MontoExento As Double = MonAnualSM * 5 * nExentos
                        aW(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        '_MONTOS
                        If mTRABAJADOR.SueldoDiario <= MonAnualSM Then
                            aW(1) = aW(0)
                        Else
                            If ((aW(0) / 2)) <= MontoExento Then
                                aW(1) = (aW(0) / 2)
                                aW(2) = aW(0) / 2
                            Else
                                aW(1) = MontoExento
                                aW(2) = aW(0) - MontoExento
                            End If
                        End If
                    End If
                End With
            End With
            Return aW
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pay is two daily salaries per day, split like double time. The difference is that
    ''' the nExentos argument is replaced by the day count rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double) As Double()
        Dim aW(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then '.. FESTIVO
                        Dim MonAnualSM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Fractional days round up to a whole count: 1.5 gives 2, 2 stays 2, and
                        ' 0.25 gives 1. The cap for 1.5 days is therefore the minimum × 5 × 2.
                        nExentos = IIf((Dias - Decimal.Truncate(Dias) > 0), Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                        Dim MontoExento As Double = MonAnualSM * 5 * nExentos
                        aW(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                        '_MONTOS
                        If mTRABAJADOR.SueldoDiario <= MonAnualSM Then
                            aW(1) = aW(0)
                        Else
                            If ((aW(0) / 2)) <= MontoExento Then
                                aW(1) = (aW(0) / 2)
                                aW(2) = aW(0) / 2
                            Else
                                aW(1) = MontoExento
                                aW(2) = aW(0) - MontoExento
                            End If
                        End If
                    End If
                End With
            End With
            Return aW
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P12 ANTICIPO DE SUELDO"
    ''' <summary>
    ''' Cap1 days are paid at the daily salary, then the Cap2 amount is added. When Cap1 is zero,
    ''' the existing Total is kept and Cap2 is added on top of it, so Total is fully recomputed only
    ''' when Cap1 is nonzero.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR  '.. Trabajador 
                With mCONCEPTOS  '.. Conceptos
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("12").Total += .Item("12").Cap2
                    With .Item("PGR1") : .Total += mCONCEPTOS("12").Total : End With
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P13 GRATIFICACIONES"
    ''' <summary>
    ''' Total is always recomputed as Cap1 days times the daily salary plus Cap2, all of it taxable.
    ''' For example, 2 days at 300 plus 500 gives 1100.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR  '.. Trabajador 
                With mCONCEPTOS
                    .Item("13").Total = (.Item("13").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("13").Cap2
                    With .Item("PGR1") : .Total += mCONCEPTOS("13").Total : End With
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P13A GRATIFICACIONES ESPECIALES"
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes Total, taken as an amount. When all three
    ''' are zero, the previous Total stays and is still added to "PGR1".
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                Else
                    If .Item("13A").Cap2 <> 0 Then
                        .Item("13A").Total = .Item("13A").Cap2
                    Else
                        If .Item("13A").Cap3 <> 0 Then .Item("13A").Total = .Item("13A").Cap3
                    End If
                End If
                With .Item("PGR1") : .Total += mCONCEPTOS("13A").Total : End With
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function
#End Region

#End Region
#End Region
End Class
