' Computes payroll concept amounts for one worker and period by reading and writing entries of a
' concept collection keyed by codes such as "05", "10", "PGR1" and "EXEN". The public p_ routines
' each set a concept's Total, Exento and Gravado, often from a captured value Cap1. Several add
' their amount into the running totals PGR1 or PGR2, so they rely on those totals, and on earlier
' concepts such as "31", already holding values from the same run. The overtime routine groups
' time records by week, splits hours into double and triple, and asks private helpers for pay and
' exempt shares. It passes a running exempt amount between the helpers so that the weekly exempt
' ceiling is shared. Helpers return small Double arrays read by index position, errors are shown
' in a message box, and results travel through the concept entries rather than through return
' values.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO : Implements I_FORMULARIO

    ''' <summary>
    ''' Fills pending days ("DPEND") and their pay ("05"). A captured nonzero Cap1 wins. Otherwise,
    ''' days are derived only for a worker who had no pay in the previous period and whose last
    ''' movement was "A" or "R" and fell inside that previous period. The pay is days times
    ''' SueldoDiario; it is added to PGR1 and recorded as fully taxable.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                   , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim K_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            K_CONCEPTOS = mCONCEPTOS


            'DIAS PENDIENTES
            K_CONCEPTOS("DPEND").Total = 0

            If K_CONCEPTOS("DPEND").Capturado Then

                ' A captured entry whose Cap1 is zero leaves DPEND at zero and does not touch
                ' "05".
                If K_CONCEPTOS("DPEND").Cap1 <> 0 Then
                    'En DIAS PENDIENTES
                    K_CONCEPTOS("DPEND").Total = K_CONCEPTOS("DPEND").Cap1

                    'Pagados en Dias Pendientes
                    K_CONCEPTOS("05").Cap1 = K_CONCEPTOS("DPEND").Total
                    ' Example: 3 captured days with SueldoDiario 250 give "05" a Cap1 of 3 and a
                    ' Total of 750.
                    K_CONCEPTOS("05").Total = K_CONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If

            Else

                'Si el trabajador es un reingreso APLICA
                If mTRABAJADOR.PercPeriodoAnt = 0 And _
                    (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                    'El ultimo MOVIMIENTO
                    '   fue en el PERIODO ANTERIOR
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt _
                        And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                        'Dias Pendientes
                        K_CONCEPTOS("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' DateDiff counts calendar days from the last movement to the period
                        ' start, so a movement 10 days before the start gives 10. The clamp stops
                        ' the count from going below zero.
                        If K_CONCEPTOS("DPEND").Total < 0 Then K_CONCEPTOS("DPEND").Total = 0

                        'Pagados en Dias Pendientes
                        K_CONCEPTOS("05").Cap1 = K_CONCEPTOS("DPEND").Total
                        ' Same pay rule as the captured branch: 4 days at SueldoDiario 200 give
                        ' 800.
                        K_CONCEPTOS("05").Total = K_CONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If


                End If


            End If

            ' Runs whichever branch was taken, so when no branch assigned "05" its existing Total
            ' is what gets added to PGR1. The whole amount is then recorded as taxable.
            K_CONCEPTOS("PGR1").Total = K_CONCEPTOS("PGR1").Total + K_CONCEPTOS("05").Total
            K_CONCEPTOS("05").Exento = 0
            K_CONCEPTOS("05").Gravado = K_CONCEPTOS("05").Total - K_CONCEPTOS("05").Exento


        Catch ex As Exception
            ' The error is shown and swallowed; concept entries keep whatever was written before
            ' the failure.
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Uses the captured Cap1 when present and otherwise keeps the Total already on "06". The whole
    ''' amount is exempt, and unlike the neighbouring concepts it is not added to PGR1.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim K_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            K_CONCEPTOS = mCONCEPTOS

            If K_CONCEPTOS("06").Capturado Then
                K_CONCEPTOS("06").Total = K_CONCEPTOS("06").Cap1
            End If

            K_CONCEPTOS("06").Exento = K_CONCEPTOS("06").Total
            K_CONCEPTOS("06").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Takes Cap1 as the Total when captured and otherwise keeps the existing Total. The amount is
    ''' then added to PGR1 and marked as fully taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim K_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            K_CONCEPTOS = mCONCEPTOS

            If K_CONCEPTOS("07").Capturado Then
                K_CONCEPTOS("07").Total = K_CONCEPTOS("07").Cap1
            End If
            K_CONCEPTOS("PGR1").Total = K_CONCEPTOS("PGR1").Total + K_CONCEPTOS("07").Total
            K_CONCEPTOS("07").Exento = 0
            K_CONCEPTOS("07").Gravado = K_CONCEPTOS("07").Total - K_CONCEPTOS("07").Exento
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Same pattern as "07" for concept "08": the captured Cap1 or the existing Total is added to
    ''' PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim K_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            K_CONCEPTOS = mCONCEPTOS
            If K_CONCEPTOS("08").Capturado Then
                K_CONCEPTOS("08").Total = K_CONCEPTOS("08").Cap1
            End If
            K_CONCEPTOS("PGR1").Total = K_CONCEPTOS("PGR1").Total + K_CONCEPTOS("08").Total
            K_CONCEPTOS("08").Exento = 0
            K_CONCEPTOS("08").Gravado = K_CONCEPTOS("08").Total - K_CONCEPTOS("08").Exento
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Computes "08A" and adds it to PGR2 rather than PGR1. Without a captured value, it tops up
    ''' concept "31" to 16 times the zone minimum wage, so "31" must already be calculated in this
    ''' run.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim K_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim K_TRABAJADOR As CLS_TRABAJADORc
        Dim SUELDOMINIMO As Double
        Dim UA As Double

        Dim SMGDF As Double

        Try
            K_CONCEPTOS = mCONCEPTOS
            K_TRABAJADOR = mTRABAJADOR

            K_CONCEPTOS("08A").Total = 0
            K_TRABAJADOR.LoadKardexBasico()

            If (K_CONCEPTOS("08A").Capturado = True) Then
                K_CONCEPTOS("08A").Total = K_CONCEPTOS("08A").Cap1
            Else

                SUELDOMINIMO = gPARAMS02.SalarioMinimoZona
                ' Example: a SalarioMinimoZona of 200 gives a ceiling of 3200; with "31" at 2500,
                ' "08A" becomes 700.
                SMGDF = SUELDOMINIMO * 16

                ' When "31" is zero, "08A" stays at the zero set above. Nothing clamps the
                ' difference, so a "31" total above the ceiling yields a negative "08A".
                If K_CONCEPTOS("31").Total <> 0 Then K_CONCEPTOS("08A").Total = SMGDF - K_CONCEPTOS("31").Total
            End If
            K_CONCEPTOS("PGR2").Total = K_CONCEPTOS("PGR2").Total + K_CONCEPTOS("08A").Total
            K_CONCEPTOS("08A").Exento = 0
            K_CONCEPTOS("08A").Gravado = K_CONCEPTOS("08A").Total - K_CONCEPTOS("08A").Exento

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Turns weekly time records into overtime pay: doubles ("10"), triples ("11"), holiday ("17"),
    ''' rest day ("18") and fixed hours ("10C"). Exempt parts are gathered in EX10, EX17 and EX18
    ''' and finally added to EXEN. The routine is Overridable and returns at once when no time
    ''' collection is passed.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If mCONCEPTOSHrs Is Nothing Then Exit Function

        'CALCULOS PARA HORAS EXTRAS
        Dim dbTiempoDob As Double
        ' nSemana holds the week of the previous record, first while grouping and later to decide
        ' when Pagado is reset.
        Dim HR_CANTIDAD As Double, HR_FACTOR As Double, nSemana As Integer
        Dim K_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Laborado As Integer

        Dim DOB_() As Double, TRIP_() As Double, FEST_() As Double, DESC_() As Double, FIJ_() As Double

        Dim K_HORASEXTRASDOBLES As Double, K_HORASEXTRASTRIPLES As Double, K_HORAS_COLECCION As CLS_TIEMPoEXTRA_COLLECTION
        Dim K_HORA_ As CLS_TIEMPoEXTRA, K_HORASCOLECC_ As CLS_TIEMPoEXTRA, K_COLECGRUP_ As CLS_TIEMPoEXTRA
        Dim EXT10 As Integer, EXT17 As Integer, EXT18 As Integer, nSalMin As Double, nSegundasHoras As Integer
        ' Pagado is the running exempt amount passed to helpers as AcumEx and grown from their
        ' index 3 result. Seg02 holds the minimum wage for the period.
        Dim Pagado As Double, K_TRABAJADOR As CLS_TRABAJADORc, Seg02 As Double

        Dim K_PERIODO As CLS_PERIODO

        Try
            '------------------------------------------------------------------------------'
            K_PERIODO = mPERIODO
            K_CONCEPTOS = mCONCEPTOS
            K_TRABAJADOR = mTRABAJADOR

            ' Only these three totals are cleared. "10C", "17", "18", EX17, EX18, the Cap1
            ' counters and the Exento of "10" are added onto whatever they already hold.
            K_CONCEPTOS("10").Total = 0
            K_CONCEPTOS("EX10").Total = 0
            K_CONCEPTOS("11").Total = 0
            Pagado = 0

            K_HORAS_COLECCION = New CLS_TIEMPoEXTRA_COLLECTION

            ' Laborado ends as the count of raw time records, not of weeks, and is later passed to
            ' the helpers as HR_FACTOR.
            Laborado = 0

            For Each K_HORA_ In mCONCEPTOSHrs

                Laborado = Laborado + 1

                ' Records merge only when consecutive records share a week, so the input must be
                ' ordered by week to get one group per week. Because nSemana starts at 0, a first
                ' record whose Semana is 0 takes the lookup branch instead of creating a group.
                If K_HORA_.Semana <> nSemana Then
                    K_COLECGRUP_ = New CLS_TIEMPoEXTRA
                    K_COLECGRUP_.ClaveConcepto = K_HORA_.Semana.ToString
                Else
                    ' The group for the current week is fetched by its key, which is the week
                    ' number as text.
                    K_COLECGRUP_ = K_HORAS_COLECCION(K_HORA_.Semana.ToString)
                End If


                K_COLECGRUP_.DescansoActuales = K_COLECGRUP_.DescansoActuales + K_HORA_.DescansoActuales
                K_COLECGRUP_.DescansoAnteriores = K_COLECGRUP_.DescansoAnteriores + K_HORA_.DescansoAnteriores
                K_COLECGRUP_.DescansoTotal = K_COLECGRUP_.DescansoTotal + K_HORA_.DescansoTotal
                K_COLECGRUP_.FestivoActual = K_COLECGRUP_.FestivoActual + K_HORA_.FestivoActual
                K_COLECGRUP_.FestivoAnteriores = K_COLECGRUP_.FestivoAnteriores + K_HORA_.FestivoAnteriores
                K_COLECGRUP_.FestivoTotal = K_COLECGRUP_.FestivoTotal + K_HORA_.FestivoTotal
                K_COLECGRUP_.HorasExtraActuales = K_COLECGRUP_.HorasExtraActuales + K_HORA_.HorasExtraActuales
                K_COLECGRUP_.HorasExtraAnteriores = K_COLECGRUP_.HorasExtraAnteriores + K_HORA_.HorasExtraAnteriores
                K_COLECGRUP_.HorasExtraTotales = K_COLECGRUP_.HorasExtraTotales + K_HORA_.HorasExtraTotales

                K_COLECGRUP_.HorasExtra_fijas = K_COLECGRUP_.HorasExtra_fijas + K_HORA_.HorasExtra_fijas

                K_COLECGRUP_.ClavePeriodo = K_HORA_.ClavePeriodo

                K_COLECGRUP_.Semana = K_HORA_.Semana

                K_HORAS_COLECCION.Add(K_COLECGRUP_)

                nSemana = K_HORA_.Semana

            Next

            ' Reset so that a first week other than 0 starts with Pagado at zero.
            nSemana = 0
            Seg02 = GetSalarioMinimo_(K_TRABAJADOR, K_PERIODO)
            For Each K_HORA_ In K_HORAS_COLECCION

                ' The exempt ceiling nSalMin restarts for each group: Seg02 times 10 when the
                ' period category begins with "Q", otherwise times 5. For example, Seg02 of 100 in
                ' a non-"Q" period gives 500.
                EXT10 = CInt(IIf(Mid$(K_PERIODO.Categoria, 1, 1) = "Q", 10, 5))
                nSalMin = Seg02 * EXT10

                ' nSemana is updated only inside the IsSemanaTrunca block, so when that block is
                ' skipped Pagado is reset for each group whose week is not 0.
                If K_HORA_.Semana <> nSemana Then Pagado = 0

                HR_FACTOR = Laborado
                EXT18 = CInt(IIf(Mid$(K_PERIODO.Categoria, 1, 1) = "Q", 18, 9))
                nSegundasHoras = EXT18

                ' Hours up to the threshold (18 for "Q" categories, otherwise 9) are doubles, and
                ' the excess is triples. For example, 20 hours in a "Q" period give 18 doubles and
                ' 2 triples, while 12 hours otherwise give 9 and 3. The split adds onto any
                ' doubles or triples the group already holds.
                K_HORA_.HorasExtraDobles = K_HORA_.HorasExtraDobles + IIf(K_HORA_.HorasExtraActuales >= nSegundasHoras, nSegundasHoras, K_HORA_.HorasExtraActuales)
                K_HORA_.HorasExtraTriples = K_HORA_.HorasExtraTriples + IIf(K_HORA_.HorasExtraActuales >= nSegundasHoras, K_HORA_.HorasExtraActuales - nSegundasHoras, 0)

                ' The flag is read from K_COLECGRUP_, which after the grouping loop refers to the
                ' last group built, so one value governs every week in this loop.
                If K_COLECGRUP_.IsSemanaTrunca = False Then


                    ' DOBLES
                    ' -------
                    DOB_ = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, K_HORA_.HorasExtraDobles, 0, CInt(HR_FACTOR), Pagado)

                    ' DOB_(0) is the pay, DOB_(1) the exempt share, DOB_(2) the taxable share and
                    ' DOB_(3) the running exempt figure, which already includes the Pagado passed
                    ' in as AcumEx.
                    K_CONCEPTOS("10").Cap1 = K_CONCEPTOS("10").Cap1 + K_HORA_.HorasExtraDobles
                    K_CONCEPTOS("10").Total = K_CONCEPTOS("10").Total + DOB_(0)
                    Pagado = Pagado + DOB_(3)

                    K_HORASEXTRASDOBLES = DOB_(1)

                    ' When the exempt share reaches the remaining ceiling, only the ceiling is
                    ' exempted and it is used up, and this branch adds nothing to PGR1. Otherwise
                    ' the full exempt share counts and the ceiling shrinks: 500 minus 300 leaves
                    ' 200 for the later concepts of the same week.
                    If K_HORASEXTRASDOBLES >= nSalMin Then
                        K_CONCEPTOS("EX10").Total = K_CONCEPTOS("EX10").Total + nSalMin
                        K_CONCEPTOS("10").Exento = K_CONCEPTOS("10").Exento + nSalMin
                        K_CONCEPTOS("10").Gravado = K_CONCEPTOS("10").Total - K_CONCEPTOS("10").Exento
                        nSalMin = 0
                    Else
                        K_CONCEPTOS("EX10").Total = K_CONCEPTOS("EX10").Total + DOB_(1)
                        K_CONCEPTOS("PGR1").Total = K_CONCEPTOS("PGR1").Total + DOB_(2)
                        K_CONCEPTOS("10").Exento = K_CONCEPTOS("10").Exento + DOB_(1)
                        K_CONCEPTOS("10").Gravado = K_CONCEPTOS("10").Total - K_CONCEPTOS("10").Exento

                        nSalMin = nSalMin - DOB_(1)
                        nSalMin = CDbl(IIf(nSalMin <= 0, 0, nSalMin))

                    End If

                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    ' TRIPLES
                    '--------
                    TRIP_ = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, K_HORA_.HorasExtraTriples)

                    ' Triples are wholly taxable. Their pay goes to PGR1, they neither read nor
                    ' grow Pagado, and the Exento of "11" is set to zero for each week.
                    K_CONCEPTOS("11").Cap1 = K_CONCEPTOS("11").Cap1 + K_HORA_.HorasExtraTriples
                    K_CONCEPTOS("11").Total = K_CONCEPTOS("11").Total + TRIP_(0)
                    K_CONCEPTOS("PGR1").Total = K_CONCEPTOS("PGR1").Total + TRIP_(2)
                    K_CONCEPTOS("11").Exento = 0
                    K_CONCEPTOS("11").Gravado = K_CONCEPTOS("11").Total - K_CONCEPTOS("11").Exento


                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    ' FESTIVO
                    ' --------
                    FEST_ = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, K_HORA_.FestivoActual, 0, HR_FACTOR, Pagado)

                    ' Holidays use only FestivoActual, and Pagado grows by FEST_(3) before the
                    ' exempt share is weighed against the ceiling.
                    K_CONCEPTOS("17").Cap1 = K_CONCEPTOS("17").Cap1 + K_HORA_.FestivoActual
                    K_CONCEPTOS("17").Total = K_CONCEPTOS("17").Total + FEST_(0)
                    Pagado = Pagado + FEST_(3)

                    K_HORASEXTRASDOBLES = FEST_(1)

                    ' Follows the doubles ceiling rule with two differences: nothing is added to
                    ' PGR1, and when the ceiling is already zero but "17" has an amount, a token
                    ' 0.01 is recorded as exempt.
                    If K_HORASEXTRASDOBLES >= nSalMin Then
                        If nSalMin > 0 Then
                            K_CONCEPTOS("EX17").Total = K_CONCEPTOS("EX17").Total + nSalMin
                            K_CONCEPTOS("17").Exento = K_CONCEPTOS("17").Exento + nSalMin
                            K_CONCEPTOS("17").Gravado = K_CONCEPTOS("17").Total - K_CONCEPTOS("17").Exento
                            nSalMin = 0
                        Else
                            If K_CONCEPTOS("17").Total <> 0 Then
                                K_CONCEPTOS("EX17").Total = K_CONCEPTOS("EX17").Total + 0.01
                                K_CONCEPTOS("17").Exento = K_CONCEPTOS("17").Exento + 0.01
                                K_CONCEPTOS("17").Gravado = K_CONCEPTOS("17").Total - K_CONCEPTOS("17").Exento
                                nSalMin = 0
                            End If
                        End If
                    Else
                        ' Example: with a remaining ceiling of 200 and a holiday exempt share of
                        ' 150, 150 is exempted and 50 remains for rest days.
                        If K_HORASEXTRASDOBLES <> 0 Then

                            K_CONCEPTOS("EX17").Total = K_CONCEPTOS("EX17").Total + K_HORASEXTRASDOBLES
                            K_CONCEPTOS("17").Exento = K_CONCEPTOS("17").Exento + K_HORASEXTRASDOBLES
                            K_CONCEPTOS("17").Gravado = K_CONCEPTOS("17").Total - K_CONCEPTOS("17").Exento

                            nSalMin = nSalMin - K_HORASEXTRASDOBLES
                            nSalMin = CDbl(IIf(nSalMin <= 0, 0, nSalMin))
                        Else
                            If K_CONCEPTOS("17").Total <> 0 And K_HORASEXTRASDOBLES > 0 Then
                                K_CONCEPTOS("EX17").Total = K_CONCEPTOS("EX17").Total + 0.01
                                K_CONCEPTOS("17").Exento = K_CONCEPTOS("17").Exento + 0.01
                                K_CONCEPTOS("17").Gravado = K_CONCEPTOS("17").Total - K_CONCEPTOS("17").Exento
                                nSalMin = 0
                            End If
                        End If
                    End If

                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    ' DESCANSO
                    '----------
                    DESC_ = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, K_HORA_.DescansoActuales, 0, HR_FACTOR, Pagado)

                    ' Rest days follow the doubles pattern. SUB_DESCANSO_ scales its own limit by
                    ' HR_FACTOR, the count of time records, so that limit differs from the weekly
                    ' nSalMin applied below.
                    K_CONCEPTOS("18").Cap1 = K_CONCEPTOS("18").Cap1 + K_HORA_.DescansoActuales
                    K_CONCEPTOS("18").Total = K_CONCEPTOS("18").Total + DESC_(0)
                    Pagado = Pagado + DESC_(3)

                    K_HORASEXTRASDOBLES = DESC_(1)

                    If K_HORASEXTRASDOBLES >= nSalMin Then
                        K_CONCEPTOS("EX18").Total = K_CONCEPTOS("EX18").Total + nSalMin
                        K_CONCEPTOS("18").Exento = K_CONCEPTOS("18").Exento + nSalMin
                        K_CONCEPTOS("18").Gravado = K_CONCEPTOS("18").Total - K_CONCEPTOS("18").Exento
                        nSalMin = 0
                    Else
                        K_CONCEPTOS("EX18").Total = K_CONCEPTOS("EX18").Total + DESC_(1)
                        K_CONCEPTOS("PGR1").Total = K_CONCEPTOS("PGR1").Total + DESC_(2)
                        K_CONCEPTOS("18").Exento = K_CONCEPTOS("18").Exento + DESC_(1)
                        K_CONCEPTOS("18").Gravado = K_CONCEPTOS("18").Total - K_CONCEPTOS("18").Exento
                        nSalMin = nSalMin - DESC_(1)
                        nSalMin = CType(IIf(nSalMin <= 0, 0, nSalMin), Double)
                    End If

                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    ' FIJAS
                    ' ------
                    FIJ_ = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, K_HORA_.HorasExtra_fijas, 0, CInt(HR_FACTOR), Pagado)
                    ' Fixed hours are not checked against nSalMin. The helper's exempt share goes
                    ' straight to EX10 and its taxable share to PGR1.
                    K_CONCEPTOS("10C").Cap1 = K_CONCEPTOS("10C").Cap1 + K_HORA_.HorasExtra_fijas
                    K_CONCEPTOS("10C").Total = K_CONCEPTOS("10C").Total + FIJ_(0)
                    K_CONCEPTOS("EX10").Total = K_CONCEPTOS("EX10").Total + FIJ_(1)
                    K_CONCEPTOS("PGR1").Total = K_CONCEPTOS("PGR1").Total + FIJ_(2)
                    K_CONCEPTOS("10C").Exento = K_CONCEPTOS("10C").Exento + FIJ_(1)
                    K_CONCEPTOS("10C").Gravado = K_CONCEPTOS("10C").Total - K_CONCEPTOS("10C").Exento
                    Pagado = Pagado + FIJ_(3)

                    ' Set only here, so at the next group the Pagado reset above treats the week
                    ' as unchanged only when this block ran for the previous group with the same
                    ' week.
                    nSemana = K_HORA_.Semana

                End If

            Next

            ' EXEN receives the three exempt totals once, after all weeks; EX10 combines doubles
            ' and fixed hours.
            K_CONCEPTOS("EXEN").Total = K_CONCEPTOS("EXEN").Total + K_CONCEPTOS("EX10").Total
            K_CONCEPTOS("EXEN").Total = K_CONCEPTOS("EXEN").Total + K_CONCEPTOS("EX17").Total
            K_CONCEPTOS("EXEN").Total = K_CONCEPTOS("EXEN").Total + K_CONCEPTOS("EX18").Total

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns four slots: index 0 holds pay at three times the hourly rate (SueldoDiario over 8),
    ''' and index 2 holds the same amount as taxable. Indexes 1 and 3 stay zero, and all slots stay
    ''' zero for zero or negative hours. Example: SueldoDiario 400 and 2 hours give 400 / 8 * 3 * 2
    ''' = 300.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim RES(3) As Double

        Try

            With mTRABAJADOR

                If Horas > 0 Then

                    RES(0) = .SueldoDiario / 8 * 3 * Horas '"HORASEXTRASTRIPLES.Total" = 3 VECES LA VELOCIDAD

                    'RES(0)=3 VECES LA VELOCIDAD ;
                    'RES(1)=TOTAL EXENTO POR NO SUPERACION;
                    'RES(2)=TOTAL GRAVABLE EN CASO DE SUPERACION

                    RES(2) = RES(0) '"HORASEXTRASTRIPLES.Total" = 3 VECES LA VELOCIDAD

                End If

                Return RES

            End With

        Catch ex As Exception
            ' After this handler the function returns Nothing, so the caller's indexing of the
            ' result throws and is reported by the caller's own handler.
            Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices double-time hours and splits the pay against a ceiling Ph_Sem, which is the minimum
    ''' wage times 10 for "Q" categories and times 5 otherwise. Index 0 is pay, 1 the exempt share,
    ''' 2 the taxable share and 3 the running exempt total after adding AcumEx; a fifth slot stays
    ''' zero. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal Horas As Double _
                                               , ByVal MontoAnterior As Double _
                                               , ByVal nExentos As Integer _
                                               , ByVal AcumEx As Double) As Double()

        Dim RES(4) As Double
        Dim SALARIOMINIMO As Double
        Dim SM As Double


        Dim Ph_Sem As Double

        Try

            With mTRABAJADOR

                If Horas > 0 Then


                    SALARIOMINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    SM = CDbl(IIf(Mid$(mPERIODO.Categoria, 1, 1) = "Q", 10, 5))
                    Ph_Sem = SALARIOMINIMO * SM

                    RES(0) = .SueldoDiario / 8 * 2 * Horas

                    ' A worker at or below the minimum wage has the whole amount exempt and
                    ' nothing taxable.
                    If .SueldoDiario <= SALARIOMINIMO Then
                        RES(1) = RES(0)
                        RES(3) = RES(0)
                    Else
                        ' Above the minimum wage, half the pay is exempt up to Ph_Sem. For
                        ' example, SueldoDiario 400, a minimum of 100 and 9 hours give pay of 900;
                        ' half is 450, which is within a ceiling of 500, so 450 is exempt and 450
                        ' taxable.
                        If (RES(0) / 2) <= Ph_Sem Then
                            RES(1) = RES(0) / 2
                            RES(2) = RES(0) / 2
                            RES(3) = RES(0) / 2
                        Else
                            RES(1) = Ph_Sem
                            RES(2) = RES(0) - Ph_Sem
                            RES(3) = Ph_Sem
                        End If
                    End If

                    ' Counts what was already exempted this week. Continuing the example with
                    ' AcumEx 100: 100 + 450 exceeds 500, so the exempt share drops to 400 and
                    ' index 3 becomes 500. The taxable share in index 2 is not raised by this
                    ' reduction.
                    If AcumEx + RES(3) > Ph_Sem Then

                        RES(1) = Ph_Sem - AcumEx
                        If RES(1) < 0 Then RES(1) = 0

                        RES(3) = Ph_Sem

                    Else

                        RES(3) = AcumEx + RES(3)

                    End If

                End If

                Return RES

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same split as the double-hours helper, except that pay uses SueldoDiario over 7 and the
    ''' ceiling is the minimum wage times 5 whatever the period category. Example: SueldoDiario 350
    ''' and 4 hours give 350 / 7 * 2 * 4 = 400.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal Horas As Double _
                                               , ByVal MontoAnterior As Double _
                                               , ByVal nExentos As Integer _
                                               , ByVal AcumEx As Double) As Double()

        Dim RES(4) As Double
        Dim SALARIOMINIMO As Double
        Dim Ph_Sem As Double

        Try

            With mTRABAJADOR

                If Horas > 0 Then


                    SALARIOMINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    Ph_Sem = SALARIOMINIMO * 5

                    RES(0) = .SueldoDiario / 7 * 2 * Horas

                    If .SueldoDiario <= SALARIOMINIMO Then
                        RES(1) = RES(0)
                        RES(3) = RES(0)
                    Else
                        If (RES(0) / 2) <= Ph_Sem Then
                            RES(1) = RES(0) / 2
                            RES(2) = RES(0) / 2
                            RES(3) = RES(0) / 2
                        Else
                            RES(1) = Ph_Sem
                            RES(2) = RES(0) - Ph_Sem
                            RES(3) = Ph_Sem
                        End If
                    End If

                    ' The exempt share is cut to whatever is left below Ph_Sem after AcumEx, with
                    ' a floor of zero, and index 3 is capped at Ph_Sem.
                    If AcumEx + RES(3) > Ph_Sem Then

                        RES(1) = Ph_Sem - AcumEx
                        If RES(1) < 0 Then RES(1) = 0

                        RES(3) = Ph_Sem

                    Else

                        RES(3) = AcumEx + RES(3)

                    End If

                End If

                Return RES

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices rest days at twice SueldoDiario per day, against a ceiling of the minimum wage times
    ''' 5 times nExentos; a minimum of 100 with nExentos 2 gives 1000. With nExentos 0 the ceiling
    ''' is zero, so above the minimum wage all pay becomes taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal Dias As Double _
                                   , ByVal MontoAnterior As Double _
                                   , ByVal nExentos As Double _
                                   , ByVal AcumEx As Double) As Double()


        Dim RES(4) As Double
        Dim SALARIOMINIMO As Double
        Dim Ph_Sem As Double

        Try

            With mTRABAJADOR

                If Dias > 0 Then


                    SALARIOMINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    Ph_Sem = SALARIOMINIMO * 5 * nExentos

                    RES(0) = .SueldoDiario * 2 * Dias

                    ' At or below the minimum wage everything starts exempt, and only the AcumEx
                    ' check below can cut it back.
                    If .SueldoDiario <= SALARIOMINIMO Then
                        RES(1) = RES(0)
                        RES(3) = RES(0)
                    Else
                        If (RES(0) / 2) <= Ph_Sem Then
                            RES(1) = RES(0) / 2
                            RES(2) = RES(0) / 2
                            RES(3) = RES(0) / 2
                        Else
                            RES(1) = Ph_Sem
                            RES(2) = RES(0) - Ph_Sem
                            RES(3) = Ph_Sem
                        End If
                    End If

                    If AcumEx + RES(3) > Ph_Sem Then

                        RES(1) = Ph_Sem - AcumEx
                        If RES(1) < 0 Then RES(1) = 0

                        RES(3) = Ph_Sem

                    Else

                        RES(3) = AcumEx + RES(3)

                    End If

                End If
                Return RES

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Works like the rest-day helper, but the nExentos argument is replaced by the number of days
    ''' rounded up, so the ceiling grows with the holidays worked.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal Dias As Double _
                                  , ByVal MontoAnterior As Double _
                                  , ByVal nExentos As Double _
                                  , ByVal AcumEx As Double) As Double()

        Dim RES(4) As Double
        Dim SALARIOMINIMO As Double
        Dim Ph_Sem As Double

        Try

            With mTRABAJADOR

                If Dias > 0 Then


                    SALARIOMINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' Rounds Dias up to whole days: 1.5 gives 2 and 2 stays 2. With a minimum wage
                    ' of 100 and 1.5 days, the ceiling is 100 * 5 * 2 = 1000.
                    nExentos = IIf((Dias - Decimal.Truncate(CDec(Dias)) > 0), Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    Ph_Sem = SALARIOMINIMO * 5 * nExentos

                    ' Example: SueldoDiario 400 and 1.5 days give pay of 1200; half is 600, which
                    ' is within 1000, so 600 is exempt and 600 taxable before the AcumEx check.
                    RES(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SALARIOMINIMO Then
                        RES(1) = RES(0)
                        RES(3) = RES(0)
                    Else
                        If (RES(0) / 2) <= Ph_Sem Then
                            RES(1) = RES(0) / 2
                            RES(2) = RES(0) / 2
                            RES(3) = RES(0) / 2
                        Else
                            RES(1) = Ph_Sem
                            RES(2) = RES(0) - Ph_Sem
                            RES(3) = Ph_Sem
                        End If
                    End If

                    If AcumEx + RES(3) > Ph_Sem Then

                        RES(1) = Ph_Sem - AcumEx
                        If RES(1) < 0 Then RES(1) = 0

                        RES(3) = Ph_Sem

                    Else

                        RES(3) = AcumEx + RES(3)

                    End If


                End If

                Return RES

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Handles concept "10A" like "07": Cap1 when captured, otherwise the existing Total, added to
    ''' PGR1 and fully taxable. It does not go through the overtime helpers.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim K_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            K_CONCEPTOS = mCONCEPTOS
            If K_CONCEPTOS("10A").Capturado Then
                K_CONCEPTOS("10A").Total = K_CONCEPTOS("10A").Cap1
            End If
            K_CONCEPTOS("PGR1").Total = K_CONCEPTOS("PGR1").Total + K_CONCEPTOS("10A").Total
            K_CONCEPTOS("10A").Exento = 0
            K_CONCEPTOS("10A").Gravado = K_CONCEPTOS("10A").Total - K_CONCEPTOS("10A").Exento
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

        Return Nothing

    End Function

End Class
