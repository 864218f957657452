' Computes one worker's payroll concept amounts by reading and writing entries of a shared concept
' collection keyed by short codes, each entry holding captured inputs (Cap1, Cap2, Cap3), a
' Capturado flag, and computed Total, Exento and Gravado values. Each public routine follows one
' pattern: use captured values when present, otherwise derive the amount from the worker's daily
' or monthly salary and from other concepts' totals, then split it into exempt and taxed parts and
' usually add it to the running PGR1 total. Order matters: the salary routine sets the DVIG day
' count that the seventh-day routine reads and then enlarges. The overtime routine sums the
' time-extra records into one accumulator and passes hours and days to private helpers that return
' four-element arrays of total, exempt and taxed amounts (index 3 is never set). Errors are caught
' per routine and shown in a message box, and any entries already written stay changed.
Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO

#Region "  Conceptos "
    ''' <summary>
    ''' If the concept is captured, Cap1 is a day count multiplied by the daily salary, and Cap2 is
    ''' a fixed amount used only when Cap1 is zero. For example, Cap1 6 with SueldoDiario 200 gives
    ''' Total 1200 and sets DVIG to 6. If it is not captured, the first character of Modo_Operacion
    ''' decides: "A" pays the DVIG days, "C" pays the monthly salary, and any other letter leaves
    ''' Total as it was. This must run before p_02_SeptimoDia, which reads DVIG.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With (mCONCEPTOS)
                If .Item("01").Capturado Then
                    If .Item("01").Cap1 <> 0 Then
                        ' DVIG is overwritten, not added to, so the captured days replace any
                        ' earlier count that later concepts would read.
                        .Item("DVIG").Total = .Item("01").Cap1
                        .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else : .Item("01").Total = 0
                    End If
                Else
                    ' Mid with start 1 and length 1 takes only the first character of the mode
                    ' string.
                    If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("DVIG").Total)
                    ElseIf Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                        .Item("01").Total = mTRABAJADOR.SueldoMensual
                    End If
                End If

                ' Exento is forced to zero, so the whole salary amount ends up in Gravado.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento


                ' PGR1 is never reset here, so every call adds this Total again.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("01").Total
            End With
        Catch ex As Exception
            ' After an exception the message is shown and the routine returns, leaving any fields
            ' written before the failure in place.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' If captured, Cap1 is a day count that adds to DVIG and is paid at the daily salary;
    ''' otherwise the first nonzero of Cap2 and Cap3 is taken as the amount. If not captured, days
    ''' are derived from DVIG, paid, and added back into DVIG. Unlike the salary routine, this one
    ''' does not add its Total to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With (mCONCEPTOS.Item("02"))
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' This adds with +=, unlike the salary routine, which overwrites DVIG with
                        ' its captured days.
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else : .Total = 0
                    End If

                Else
                    ' mDias is typed Object, so the multiplication below is late-bound on whatever
                    ' numeric type Total holds.
                    Dim mDias As Object = mCONCEPTOS.Item("DVIG").Total
                    ' Worked example: DVIG 6 gives Cap1 of about 1.0, and with SueldoDiario 200
                    ' the Total is about 200.
                    .Cap1 = mDias * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ' DVIG now also counts the seventh-day days, so any concept that reads DVIG
                    ' afterwards sees the larger figure (6 becomes about 7).
                    mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("DVIG").Total + .Cap1


                End If

            End With

            ' The split is applied after either branch, so even a captured zero Total leaves
            ' Gravado at 0.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento


        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' If captured, Cap1 is taken directly as the amount, not multiplied by salary. If not
    ''' captured, the day count comes from the DPXP entry. For example, DPXP 5 with SueldoDiario 200
    ''' gives Cap1 5 and Total 1000. Nothing is added to PGR1.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With (mCONCEPTOS.Item("02P"))
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else : .Total = 0
                    End If
                Else
                    ' Cap1 records the derived day count so it can be read back alongside Total.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

            End With

            mCONCEPTOS.Item("02P").Exento = 0
            mCONCEPTOS.Item("02P").Gravado = mCONCEPTOS.Item("02P").Total - mCONCEPTOS.Item("02P").Exento


        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Capturado flag is not checked: the first nonzero of Cap1, Cap2 and Cap3 becomes Total,
    ''' so Cap1 0 with Cap2 500 gives 500. When all three are zero, Total keeps its prior value, and
    ''' that value is still added to PGR1.
    ''' </summary>
    Public Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With (mCONCEPTOS)

                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured entry is recalculated, as Cap1 units times gPARAMS02.CuartosExtras plus
    ''' Cap2. For example, Cap1 2, CuartosExtras 50 and Cap2 10 give 110. An uncaptured entry keeps
    ''' its existing Total, which is still added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With (mCONCEPTOS)

                If .Item("04").Capturado Then
                    ' Resetting first means that when Cap1 is zero the Total is just Cap2.
                    .Item("04").Total = 0
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total = .Item("04").Total + .Item("04").Cap2
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The pending day count DPEND is rebuilt on every call. A captured nonzero Cap1 supplies it
    ''' directly. Otherwise it is derived only for a worker with no prior-period pay whose last
    ''' movement is "A" or "R" and falls inside the previous period, inclusive at both ends. Concept
    ''' 05's Total is not reset, so when neither path applies its old value is added to PGR1 again.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With (mCONCEPTOS)
                ' A zero start means a captured entry with Cap1 0 ends with DPEND 0 and leaves
                ' concept 05 untouched.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    ' Both date bounds are inclusive, and And/Or here evaluate every operand
                    ' because they are not the short-circuit forms.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' This counts the days from the last movement date up to the current
                        ' period's start. For example, a movement on the 10th and a period
                        ' starting on the 16th give 6, which at SueldoDiario 200 pays 1200.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' A movement dated after the period start would give a negative count, so
                        ' it is clamped to zero.
                        If .Item("DPEND").Total < 0 Then
                            .Item("DPEND").Total = 0
                        End If

                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Follows the same precedence as the annual bonus: the first nonzero of Cap1, Cap2 and Cap3
    ''' becomes Total, all zeros keep the old Total, and the result is added to PGR1 fully taxed.
    ''' </summary>
    Public Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With (mCONCEPTOS)

                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try


    End Function

#End Region

#Region "  Lunes a Viernes "
    ''' <summary>
    ''' Sums every time-extra record into one accumulator, then pays either the current-period
    ''' fields or, when the week is truncated, the previous-period fields. In each case it pays
    ''' double hours up to a threshold, triple hours beyond it, then holiday and rest days, and
    ''' finally adds the exempt subtotals into EXEN. Only 10, EX10, 11 and BIMS totals are reset, so
    ''' 17, 18, EX17, EX18, EXEN and every Cap1 accumulate onto whatever they already hold.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' ********************** NOTA *************************
        'SE CALCULA PRIMERO LA SEMANA DEL PERIODO ANTERIOR
        '***********************************************

        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With (mCONCEPTOS)
                ' These resets make the += postings below start from zero for these concepts only.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0

                ' MB is a scratch accumulator. Its Total field is borrowed as a counter of week
                ' changes and is cleared again before the payment logic.
                Dim MB As New CLS_TIEMPoEXTRA
                For Each TE As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    With (TE)

                        MB.DescansoActuales += .DescansoActuales
                        MB.DescansoAnteriores += .DescansoAnteriores
                        MB.DescansoTotal += .DescansoTotal
                        MB.FestivoActual += .FestivoActual
                        MB.FestivoAnteriores += .FestivoAnteriores
                        MB.FestivoTotal += .FestivoTotal
                        MB.HorasExtraActuales += .HorasExtraActuales
                        MB.HorasExtraAnteriores += .HorasExtraAnteriores
                        MB.HorasExtraTotales += .HorasExtraTotales

                        MB.ClavePeriodo = .ClavePeriodo
                        ' Each record's week is compared with the week left in MB by the previous
                        ' record (the first against MB's starting Semana), and the counter grows
                        ' by 1 on each change.
                        MB.Total += IIf(MB.Semana = .Semana, 0, 1)
                        MB.Semana = .Semana
                    End With
                Next

                Dim HorasNormales As Double
                Dim hExA As Double, hExN As Double, i4 As Integer
                Dim MontoAnterior As Double = 0
                Dim MontoTriples As Double, ExentoMv As Double, GravadoTriples As Double
                Dim S_H_E_2V As Double(), S_H_E_T1 As Double(), FV As Double(), Mv As Double()

                ' One or more week changes give 2, otherwise 1. This value reaches the helpers as
                ' their nExentos argument and multiplies the exempt cap.
                Dim nDias As Double = IIf(MB.Total > 0, 2, 1)
                ' Hours above this count (18) are treated as triple time; hours up to it as double
                ' time.
                Dim nExentos As Integer = 18

                MB.Total = 0
                If Not MB.IsSemanaTrunca Then
                    If MB.HorasExtraActuales > nExentos Then
                        ' For example, 22 current hours pay 18 as doubles here and the remaining 4
                        ' as triples below.
                        HorasNormales = nExentos
                        'calculo las horas Dobles
                        S_H_E_2V = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasNormales, 0, CInt(nDias))

                        mCONCEPTOS("10").Cap1 += HorasNormales
                        mCONCEPTOS("10").Total += S_H_E_2V(0)
                        ' Element 1 (exempt) feeds EX10 and 10.Exento; element 2 (taxed) feeds
                        ' PGR1.
                        mCONCEPTOS("EX10").Total += S_H_E_2V(1)
                        mCONCEPTOS("PGR1").Total += S_H_E_2V(2)
                        mCONCEPTOS("10").Exento += S_H_E_2V(1)
                        mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento

                        'calulo las triples
                        HorasNormales = MB.HorasExtraActuales - nExentos

                        ' A nonzero captured 11 Cap1 replaces the computed excess hours for triple
                        ' time.
                        If mCONCEPTOS("11").Cap1 <> 0 Then
                            HorasNormales = mCONCEPTOS("11").Cap1
                        End If
                        S_H_E_T1 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasNormales)

                        mCONCEPTOS("11").Cap1 = HorasNormales
                        mCONCEPTOS("11").Total += S_H_E_T1(0)
                        mCONCEPTOS("PGR1").Total += S_H_E_T1(2)

                        ' The triples helper never sets element 1, so triple time is fully taxed.
                        mCONCEPTOS("11").Exento = 0
                        mCONCEPTOS("11").Gravado = mCONCEPTOS("11").Total - mCONCEPTOS("11").Exento

                    Else
                        ' At or below the threshold all hours are doubles, and triples are paid
                        ' only when 11 Cap1 was captured.
                        HorasNormales = MB.HorasExtraActuales
                        'calculo las horas Dobles
                        S_H_E_2V = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasNormales, 0, CInt(nDias))

                        mCONCEPTOS("10").Cap1 += HorasNormales
                        mCONCEPTOS("10").Total += S_H_E_2V(0)
                        mCONCEPTOS("EX10").Total += S_H_E_2V(1)
                        mCONCEPTOS("PGR1").Total += S_H_E_2V(2)
                        mCONCEPTOS("10").Exento += S_H_E_2V(1)
                        mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                        If mCONCEPTOS("11").Cap1 <> 0 Then
                            HorasNormales = mCONCEPTOS("11").Cap1
                            S_H_E_T1 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasNormales)

                            mCONCEPTOS("11").Cap1 = HorasNormales
                            mCONCEPTOS("11").Total += S_H_E_T1(0)
                            mCONCEPTOS("PGR1").Total += S_H_E_T1(2)

                            mCONCEPTOS("11").Exento = 0
                            mCONCEPTOS("11").Gravado = mCONCEPTOS("11").Total - mCONCEPTOS("11").Exento
                        End If


                    End If
                    ' When 17 Cap2 is nonzero, its amount replaces the holiday Total, but the
                    ' exempt and taxed parts are still computed from the holiday hours.
                    If mCONCEPTOS("17").Cap2 <> 0 Then
                        'SI DOS CUANDO Salio el mes coinicidir con el sabado

                        HorasNormales = MB.FestivoActual
                        FV = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasNormales, S_H_E_2V(1), nDias)
                        mCONCEPTOS("17").Total = mCONCEPTOS("17").Cap2
                        mCONCEPTOS("EX17").Total += FV(1)
                        mCONCEPTOS("PGR1").Total += FV(2)

                        mCONCEPTOS("17").Exento += FV(1)
                        mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                    Else
                        HorasNormales = MB.FestivoActual
                        FV = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasNormales, S_H_E_2V(1), nDias)

                        ' Cap1 accumulates holiday days across calls because concept 17 is not
                        ' reset above.
                        mCONCEPTOS("17").Cap1 += HorasNormales

                        mCONCEPTOS("17").Total += FV(0)
                        mCONCEPTOS("EX17").Total += FV(1)

                        mCONCEPTOS("PGR1").Total += FV(2)

                        mCONCEPTOS("17").Exento += FV(1)
                        mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento

                    End If

                    HorasNormales = MB.DescansoActuales
                    ' Rest days are paid through the rest-day helper at twice the daily salary per
                    ' day.
                    Mv = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasNormales, S_H_E_2V(1) + FV(1), nDias)
                    mCONCEPTOS("18").Cap1 += HorasNormales
                    mCONCEPTOS("18").Total += Mv(0)
                    mCONCEPTOS("EX18").Total += Mv(1)
                    mCONCEPTOS("PGR1").Total += Mv(2)

                    mCONCEPTOS("18").Exento += Mv(1)
                    mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento

                Else
                    'calculo las horas Dobles del resto de periodo anterior
                    If MB.HorasExtraAnteriores > nExentos Then
                        ' In the truncated-week branch the doubles helper is called twice. The
                        ' first result is only kept in the local variables, and the second call's
                        ' result is what gets posted.
                        HorasNormales = nExentos
                        'calculo las horas Dobles
                        S_H_E_2V = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasNormales, 0, CInt(nDias))

                        MontoAnterior = S_H_E_2V(0) 'Lo Aplicado
                        hExA = S_H_E_2V(1)    'exento lo de arriba
                        hExN = S_H_E_2V(2)    'Exentto del trbajador

                        S_H_E_2V = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasNormales, hExA, CInt(nDias))

                        mCONCEPTOS("10").Cap1 += HorasNormales
                        mCONCEPTOS("10").Total += S_H_E_2V(0)
                        mCONCEPTOS("EX10").Total += S_H_E_2V(1)
                        mCONCEPTOS("PGR1").Total += S_H_E_2V(2)
                        mCONCEPTOS("10").Exento += S_H_E_2V(1)
                        mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento

                        'calulo las triples
                        HorasNormales = MB.HorasExtraAnteriores - nExentos
                        ' Unlike the current-week branch, a captured 11 Cap1 is not consulted
                        ' here, and Cap1 is added to rather than replaced.
                        S_H_E_T1 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasNormales)

                        MontoTriples = S_H_E_T1(0) 'Lo Aplicado
                        ExentoMv = S_H_E_T1(1)
                        GravadoTriples = S_H_E_T1(2)

                        mCONCEPTOS("11").Cap1 += HorasNormales
                        mCONCEPTOS("11").Total += MontoTriples
                        mCONCEPTOS("PGR1").Total += GravadoTriples

                        mCONCEPTOS("11").Exento = 0
                        mCONCEPTOS("11").Gravado = mCONCEPTOS("11").Total - mCONCEPTOS("11").Exento
                    Else
                        ' Previous-period hours at or below the threshold produce no triple-time
                        ' entry in this branch.
                        HorasNormales = MB.HorasExtraAnteriores
                        'calculo las horas Dobles
                        S_H_E_2V = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasNormales, 0, CInt(nDias))

                        MontoAnterior = S_H_E_2V(0) 'Lo Aplicado
                        hExA = S_H_E_2V(1)    'exento lo de arriba
                        hExN = S_H_E_2V(2)    'Exentto del trbajador

                        S_H_E_2V = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasNormales, hExA, CInt(nDias))

                        mCONCEPTOS("10").Cap1 += HorasNormales
                        mCONCEPTOS("10").Total += S_H_E_2V(0)
                        mCONCEPTOS("EX10").Total += S_H_E_2V(1)
                        mCONCEPTOS("PGR1").Total += S_H_E_2V(2)
                        mCONCEPTOS("10").Exento += S_H_E_2V(1)
                        mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                    End If

                    ' As in the current-week branch, a captured 17 Cap2 fixes the Total while the
                    ' exempt and taxed parts still come from the previous-period holiday hours.
                    If mCONCEPTOS("17").Cap2 <> 0 Then
                        HorasNormales = MB.FestivoAnteriores
                        FV = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasNormales, S_H_E_2V(1), nDias)
                        mCONCEPTOS("17").Total = mCONCEPTOS("17").Cap2
                        mCONCEPTOS("EX17").Total += FV(1)
                        mCONCEPTOS("PGR1").Total += FV(2)

                        mCONCEPTOS("17").Exento += FV(1)
                        mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                    Else

                        'calculo los festivos
                        HorasNormales = MB.FestivoAnteriores
                        FV = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasNormales, S_H_E_2V(1), nDias)

                        MontoAnterior = FV(0)
                        hExA = FV(1)
                        hExN = FV(2)

                        ' The second holiday call's result is the one posted, with the first
                        ' call's total passed as its fourth argument.
                        FV = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasNormales, MontoAnterior, nDias)

                        mCONCEPTOS("17").Cap1 += HorasNormales
                        mCONCEPTOS("17").Total += FV(0)
                        mCONCEPTOS("EX17").Total += FV(1)
                        mCONCEPTOS("PGR1").Total += FV(2)

                        mCONCEPTOS("17").Exento += FV(1)
                        mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento
                    End If


                    'CALCULO EL DESCANSO ( MARTES, AMARTES JUEVES, VIERNES Y SABADO)
                    HorasNormales = MB.DescansoAnteriores
                    Mv = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasNormales, S_H_E_2V(1) + FV(1), nDias)

                    MontoAnterior = Mv(0)
                    hExA = Mv(1)
                    hExN = Mv(2)

                    ' As with doubles and holidays, the first rest-day result is kept locally and
                    ' the second call's result is posted.
                    Mv = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasNormales, MontoAnterior, nDias)

                    mCONCEPTOS("18").Cap1 += HorasNormales
                    mCONCEPTOS("18").Total += Mv(0)
                    mCONCEPTOS("EX18").Total += Mv(1)
                    mCONCEPTOS("PGR1").Total += Mv(2)

                    mCONCEPTOS("18").Exento += Mv(1)
                    mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
                End If

                'El exentoo

                mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX10").Total
                ' EXEN receives the full current totals of EX17 and EX18, which were not reset in
                ' this routine, together with EX10.
                mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX17").Total
                mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX18").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays triple time at one eighth of the daily salary, times 3, per hour. For example,
    ''' SueldoDiario 200 and 4 hours give 300. Elements 0 and 2 both hold that amount and element 1
    ''' stays 0, so it is all taxed. Zero or negative hours return all zeros, and an exception shows
    ''' a message and returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' Arr(3) declares four elements, indexes 0 to 3, all starting at zero.
        Dim Arr(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then

                    Arr(0) = ((.SueldoDiario / 8) * 3) * Horas 'TOTAL DE TRIPLES
                    Arr(2) = Arr(0) 'TOTAL GRAVADO
                    Arr(2) = Arr(0)

                End If
                Return Arr
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays double time at one eighth of the daily salary, times 2, per hour, then splits the total
    ''' into exempt (element 1) and taxed (element 2). The exempt cap is the minimum salary from
    ''' GetSalarioMinimo_ times 5 times nExentos. For example, SueldoDiario 400 and 18 hours give
    ''' 1800; with a minimum of 100 and nExentos 2 the cap is 1000, half is 900, so exempt and taxed
    ''' are 900 each.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double _
                                          , ByVal nExentos As Integer) As Double()
        Dim Arr(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim Exento As Double = SM * 5 * nExentos
                    Arr(0) = ((.SueldoDiario / 8) * 2) * Horas 'TOTAL DE DOBLES

                    'SI SALARIO ES MENOR O IGUAL AL S.M.
                    If .SueldoDiario <= SM Then
                        ' At or below the minimum salary the whole amount is exempt and element 2
                        ' stays 0.
                        Arr(1) = Arr(0)
                    ElseIf Arr(0) / 2 <= Exento Then
                        Arr(1) = Arr(0) / 2
                        Arr(2) = Arr(0) / 2   'SON H.E DOBLES PAGAS AL 100%
                    Else
                        ' Over the cap, only the cap amount is exempt and the rest of the total is
                        ' taxed.
                        Arr(1) = Exento
                        'Lo que queda gravado del sueldo del trabajador es superior al exento,(canasta + salm.)
                        Arr(2) = Arr(0) - Exento 'TOTAL GRAVADO
                    End If
                End If
                Return Arr
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays rest days at twice the daily salary per day, so 1.5 days at 300 give 900. The exempt
    ''' and taxed split follows the same three cases as double time, with the cap equal to the
    ''' minimum salary times 5 times nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double _
                         , ByVal nExentos As Double) As Double()
        Dim Arr(3) As Double
        'ojo el salrio sera el g diario, no el descansado de este periodo
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim Exento As Double = SM * 5 * nExentos
                    Arr(0) = ((.SueldoDiario * 2) * Dias) 'TOTAL DE DOBLES

                    'SI SALARIO ES MENOR O IGUAL AL S.M.
                    If .SueldoDiario <= SM Then
                        Arr(1) = Arr(0)
                    ElseIf Arr(0) / 2 <= Exento Then
                        Arr(1) = Arr(0) / 2
                        Arr(2) = Arr(0) / 2   'SON H.E DOBLES PAGAS AL 100%
                    Else
                        Arr(1) = Exento
                        'Lo que queda gravado del sueldo del trabajador es superior al exento,(canasta + salm.)
                        Arr(2) = Arr(0) - Exento 'TOTAL GRAVADO
                    End If
                End If
                Return Arr
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays holiday days at twice the daily salary per day. It replaces the passed nExentos with
    ''' the day count rounded up, so the caller's value does not affect the cap. The exempt and
    ''' taxed split then follows the same three cases as double time.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double _
                   , ByVal nExentos As Double) As Double()
        Dim Arr(3) As Double
        'ojo el salrio sera el g diario, no el descansado de este periodo
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    'Se checa si el festivo coincide con el sabado si el numero de dias es 4 sera 3 de desacnso y uno de festivo
                    nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    Dim Exento As Double = SM * 5 * nExentos
                    Arr(0) = ((.SueldoDiario * 2) * Dias) 'TOTAL DE DOBLES

                    'SI SALARIO ES MENOR O IGUAL AL S.M.
                    If .SueldoDiario <= SM Then
                        Arr(1) = Arr(0)
                    ElseIf Arr(0) / 2 <= Exento Then
                        Arr(1) = Arr(0) / 2
                        Arr(2) = Arr(0) / 2   'SON H.E DOBLES PAGAS AL 100%
                    Else
                        Arr(1) = Exento
                        'Lo que queda gravado del sueldo del trabajador es superior al exento,(canasta + salm.)
                        Arr(2) = Arr(0) - Exento 'TOTAL GRAVADO
                    End If
                End If
                Return Arr
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Uses the same precedence as the annual bonus, but takes only three arguments: the first
    ''' nonzero of Cap1, Cap2 and Cap3 becomes Total, all zeros keep the previous Total, and the
    ''' amount is added to PGR1 fully taxed.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)

                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try


    End Function


End Class
