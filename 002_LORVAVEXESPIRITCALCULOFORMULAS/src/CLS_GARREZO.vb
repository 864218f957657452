' Computes the earnings concepts of one payroll run for a single worker; each method reads
' captured inputs (Capturado, Cap1 to Cap3) from the concept collection keyed by concept code and
' writes back Total, Exento and Gravado. Salary, seventh day and paternity leave only fill their
' own concept, while the methods from commissions onward also add their Total into the running
' gross accumulator PGR1. The day count DVIG is shared state: p_01_Sueldo sets or reads it, and
' p_02_SeptimoDia derives its days from it and then adds them back, so salary must run before
' seventh day. The overtime method groups time records by week and calls private helpers that each
' return a four-slot array of total, exempt part and taxable part, then adds the exempt sums into
' EXEN. Every method catches its own errors and shows them in a message box, so fields already
' written before a failure keep their new values.
Partial Public Class CLS_GARREZO
    Implements I_FORMULARIO

    ''' <summary>
    ''' SUELDO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks> 
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                         ByVal modo As String)

        Try
            Dim Sueldo, Exento As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' A captured salary takes priority: Cap1 is read as a number of days, Cap2
                        ' as a fixed amount. Comparing a Double with Nothing compares with 0, so
                        ' "<> Nothing" here means non-zero.
                        If .Item("01").Capturado = True Then

                            If (.Item("01").Cap1 <> Nothing) Then
                                ' Captured days are written into DVIG so that p_02_SeptimoDia,
                                ' which runs later, computes the seventh day from the same day
                                ' count.
                                .Item("DVIG").Total = .Item("01").Cap1
                                ' Example: Cap1 = 6 days and SueldoDiario = 300 gives Total =
                                ' 1800.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ElseIf .Item("01").Cap2 <> Nothing Then
                                ' With Cap2 the amount is used as is, and DVIG is left untouched.
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If

                        Else

                            ' When salary is not captured but the day count DVIG is, those days
                            ' drive the salary and are also mirrored into Cap1.
                            If .Item("DVIG").Capturado = True Then
                                .Item("01").Cap1 = .Item("DVIG").Total
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            Else
                                ' Neither salary nor days were captured, so Cap1 takes the DVIG
                                ' total already held in the collection before the worker's kardex
                                ' data is loaded.
                                .Item("01").Cap1 = .Item("DVIG").Total

                                mTRABAJADOR.LoadKardexBasico()

                                ' Only in mode "N", and only when the worker's salary-validity
                                ' check passes for this company and payroll type, is the salary
                                ' taken from vig_sueldo_diario after
                                ' MovimientoEnPeriodoActualVigenciasSueldoDiario has run;
                                ' otherwise it falls back to days times the daily salary.
                                If (mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim)) And modo = "N" Then
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                    .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                End If

                            End If


                        End If

                        ' Salary is treated as fully taxable, so Gravado always equals Total.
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
    ''' SEPTIMO DIA
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Any exception is shown in a message box and swallowed, leaving whatever fields were
        ' already written in place.
        Try
            Dim mcPagoDiasVigencia As Object

            With mCONCEPTOS.Item("02")
                ' Captured values are checked in order Cap1 (days), Cap2 (amount), Cap3 (amount);
                ' the first non-zero one wins, and if all are zero Total is set to 0.
                If .Capturado = True Then
                    If (.Cap1 <> Nothing) Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Captured seventh-day days are added onto DVIG, so after this call DVIG
                        ' counts worked days plus seventh days.
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                    ElseIf .Cap2 <> Nothing Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> Nothing Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    mcPagoDiasVigencia = mCONCEPTOS.Item("DVIG").Total
                    ' Not captured: the seventh day is about one sixth of the paid days. Example:
                    ' DVIG = 6 and SueldoDiario = 300 gives Cap1 ≈ 1, Total ≈ 300, and DVIG
                    ' becomes ≈ 7.
                    .Cap1 = mcPagoDiasVigencia * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ' This addition changes DVIG for every later reader, so calling this method
                    ' twice in one run counts the seventh day twice.
                    mCONCEPTOS.Item("DVIG").Total += .Cap1
                End If

                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PERMISO PATERNIDAD
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                ' Unlike salary, a captured Cap1 here is used directly as the amount, not as days;
                ' if it is zero the Total is 0.
                If .Capturado = True Then
                    If (.Cap1 <> Nothing) Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without capture, the paternity days come from the DPXP concept and are paid
                    ' at the worker's daily salary, e.g. 5 days at 300 gives 1500.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' COMISIONES
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' The first non-zero of Cap1, Cap2, Cap3 becomes the Total. If all three are zero,
                ' Total keeps the value it already had, and that value still goes into PGR1.
                If .Item("03").Cap1 <> Nothing Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> Nothing Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> Nothing Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' Adds onto the gross accumulator with +=, so PGR1 must be reset by the caller
                ' before a run, and calling this twice counts commissions twice.
                .Item("PGR1").Total += .Item("03").Total


                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' CUARTOS EXTRAS
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado = True Then
                    ' Cap1 is a count multiplied by the global CuartosExtras rate, and Cap2 is an
                    ' extra amount added on top. Example: Cap1 = 3, rate 50 and Cap2 = 20 gives
                    ' 170.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras + .Item("04").Cap2
                End If
                ' When not captured, the existing Total is still added to PGR1 unchanged.
                .Item("PGR1").Total += .Item("04").Total


                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' DIAS PENDIENTES
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' DPEND is reset on every call, but concept 05 is not, so when neither branch
                ' below sets it, 05 keeps its previous Total and that value is added to PGR1.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado = True Then
                    ' Captured pending days in DPEND.Cap1 are copied to 05.Cap1 and paid at the
                    ' daily salary.
                    If (.Item("DPEND").Cap1 <> Nothing) Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                Else
                    ' Pending days are derived automatically only for a worker who had no earnings
                    ' in the previous period and whose last movement was "A" or "R".
                    If (mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) Then
                        ' The movement date must fall inside the previous period's date range,
                        ' with both ends included.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts whole days between the movement date
                            ' and this period's start. Example: movement on the 10th and a period
                            ' starting on the 16th gives 6 days.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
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

    ''' <summary>
    ''' DESTAJOS
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' The same first-non-zero rule as commissions: if Cap1 to Cap3 are all zero, the
                ' previous Total is kept and still added to PGR1.
                If .Item("06").Cap1 <> Nothing Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> Nothing Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> Nothing Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total


                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' NIVELACION DE PUESTO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Only a captured value replaces the Total; otherwise the existing Total is
                ' carried into PGR1 as is.
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total += .Item("07").Total


                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' DESC. DESPENSA
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same rule as job levelling: Cap1 becomes the Total only when captured.
                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total

                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' HORAS EXTRAS
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mCONCEPTOSHrs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Without time-extra records the method exits before resetting any totals, so concepts
            ' 10, 11, 17 and 18 keep their previous values.
            If mCONCEPTOSHrs Is Nothing Then
                Exit Function
            End If
            Dim HorasTriples(), HorasDobles(), Festivos(), Descansos(), Percepcion_Semana As Double
            Dim HorasTriplesX, HorasDoblesX, FestivosC, DescansosC, cont As Integer
            Dim tHrsSemana As CLS_TIEMPoEXTRA
            Dim tHoras As CLS_TIEMPoEXTRA
            With mCONCEPTOS
                ' Only these three totals are reset; each concept's Cap1 and Exento, and the 17,
                ' 18, EX17 and EX18 totals, are added onto whatever they already hold.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                Dim Hrs As New CLS_TIEMPoEXTRA_COLLECTION
                Dim Semana As Integer
                Dim HrsExtrasDobles_Topadas As Integer
                Dim nExentos As Double

                For Each tHoras In mCONCEPTOSHrs

                    ' Records are merged into one weekly accumulator only while consecutive
                    ' records share the same week number. A new week starts a fresh
                    ' CLS_TIEMPoEXTRA keyed by the week number. Semana starts at 0, so a first
                    ' record with week 0 goes to the lookup branch.
                    If (tHoras.Semana <> Semana) Then
                        tHrsSemana = New CLS_TIEMPoEXTRA()
                        tHrsSemana.ClaveConcepto = tHoras.Semana.ToString
                    Else 'SI LA SEMANA ANTERIOR ES IGUAL
                        ' Looks up the accumulator already built for this week in Hrs by its key,
                        ' which is the week number as text.
                        tHrsSemana = Hrs(tHoras.Semana.ToString)
                    End If

                    ' Every day and hour field of the record is summed into the week, so the
                    ' second loop works on weekly totals rather than on single records.
                    tHrsSemana.DescansoActuales += tHoras.DescansoActuales
                    tHrsSemana.DescansoAnteriores += tHoras.DescansoAnteriores
                    tHrsSemana.DescansoTotal += tHoras.DescansoTotal
                    tHrsSemana.FestivoActual += tHoras.FestivoActual
                    tHrsSemana.FestivoAnteriores += tHoras.FestivoAnteriores
                    tHrsSemana.FestivoTotal += tHoras.FestivoTotal
                    tHrsSemana.HorasExtraActuales += tHoras.HorasExtraActuales
                    tHrsSemana.HorasExtraAnteriores += tHoras.HorasExtraAnteriores
                    tHrsSemana.HorasExtraTotales += tHoras.HorasExtraTotales
                    tHrsSemana.ClavePeriodo = tHoras.ClavePeriodo
                    tHrsSemana.Semana = tHoras.Semana

                    ' Add is called on every record, including records merged into a week that is
                    ' already in Hrs.
                    Hrs.Add(tHrsSemana)
                    Semana = tHoras.Semana
                Next

                ' Each week is priced separately, so the exemption cap and the nine-hour split
                ' apply per week.
                For Each tHoras In Hrs

                    HrsExtrasDobles_Topadas = 9
                    ' One exemption unit per week, which the doubles and rest-day helpers turn
                    ' into a cap of five times the daily exemption base.
                    nExentos = 1


                    ' The first nine extra hours of a week are paid double and any hours beyond
                    ' nine are paid triple; for example, 12 hours gives 9 double and 3 triple.
                    tHoras.HorasExtraDobles += IIf(tHoras.HorasExtraActuales >= 9, 9, tHoras.HorasExtraActuales)

                    tHoras.HorasExtraTriples += IIf(tHoras.HorasExtraActuales >= 9, tHoras.HorasExtraActuales - 9, 0)

                    ' The truncated-week check reads tHrsSemana, which after the first loop refers
                    ' to the last weekly accumulator built, not to the week now in tHoras.
                    If Not tHrsSemana.IsSemanaTrunca Then 'Calculo_HrsAbertas --- 2024-05-22


                        'CALCULAR LAS HORAS EXTRAS DOBLES
                        HorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, tHoras.HorasExtraDobles, 0, nExentos, .Item("10").Exento_UMA)
                        .Item("10").Cap1 += tHoras.HorasExtraDobles 'SE SUMA LAS HORAS
                        ' Cap1 accumulates hours, while Total, EX10 and Exento accumulate money
                        ' across all weeks; Gravado is recomputed after each week from the running
                        ' sums.
                        .Item("10").Total += HorasDobles(0) 'SE SUMA LOS MONTOS
                        .Item("EX10").Total += HorasDobles(1)
                        .Item("PGR1").Total += HorasDobles(2)
                        .Item("10").Exento += HorasDobles(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento


                        'CALCULAR LAS HORAS EXTRAS TRIPLES
                        HorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, tHoras.HorasExtraTriples)
                        .Item("11").Cap1 += tHoras.HorasExtraTriples 'SE SUMAN LAS HORAS
                        .Item("11").Total += HorasTriples(0) 'SE SUMAN LOS MONTOS
                        .Item("PGR1").Total += HorasTriples(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        ' FESTIVOS
                        Festivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, tHoras.FestivoActual, 0, nExentos, .Item("17").Exento_UMA)
                        .Item("17").Cap1 += tHoras.FestivoActual
                        .Item("17").Total += Festivos(0)
                        .Item("EX17").Total += Festivos(1)
                        .Item("PGR1").Total += Festivos(2)
                        .Item("17").Exento += Festivos(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        'DESCANSOS
                        Descansos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, tHoras.DescansoActuales, 0, nExentos, .Item("18").Exento_UMA)
                        .Item("18").Cap1 += tHoras.DescansoActuales
                        .Item("18").Total += Descansos(0)
                        .Item("EX18").Total += Descansos(1)
                        .Item("PGR1").Total += Descansos(2)
                        .Item("18").Exento += Descansos(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End If 'Calculo_HrsAbertas --- 2024-05-22

                Next

                ' The exempt parts of double hours, holidays and rest days are added to the global
                ' exempt accumulator EXEN, which must be reset by the caller before the run.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With


        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' HORAS EXTRAS TRIPLES
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="Horas"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal Horas As Double) As Double()

        ' Declaring with upper bound 3 gives four slots, 0 to 3. Slot 1 (exempt) stays 0 here, and
        ' for zero or negative hours all slots stay 0.
        Dim ResultTotal(3) As Double

        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' Hourly rate is a daily salary over an eight-hour day, times three. Example:
                    ' SueldoDiario 400 and 2 hours gives 50 × 3 × 2 = 300.
                    ResultTotal(0) = (.SueldoDiario / 8) * 3 * Horas
                    ResultTotal(2) = ResultTotal(0)

                    ResultTotal(2) = ResultTotal(0)
                End If
                Return ResultTotal
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' HORAS EXTRAS DOBLES DEL PERIODO 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="Horas"></param>
    ''' <param name="MontoAnterior"></param>
    ''' <param name="nExentos"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal Horas As Double, ByVal MontoAnterior As Double, _
                                               ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()

        ' Four slots: 0 is the amount, 1 the exempt part, 2 the taxable part; slot 3 is never
        ' written. With no hours all stay 0.
        Dim ResultTotal(3) As Double
        Dim mExento, ExentoT As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    If Horas > 0 Then
                        ' The concept's Exento_UMA flag picks the daily UMA or the minimum wage as
                        ' the exemption base.
                        mExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The cap is five days of the base per exemption unit. Example: a base of
                        ' 100 with nExentos 1 gives a cap of 500.
                        ExentoT = (mExento * 5) * nExentos
                        ' Double time on an eight-hour day. Example: SueldoDiario 400 and 9 hours
                        ' gives 50 × 2 × 9 = 900.
                        ResultTotal(0) = ((.SueldoDiario / 8) * 2) * Horas

                        ' A worker earning no more than the minimum wage has the whole amount
                        ' exempt, and the taxable slot stays 0, so nothing reaches PGR1 for these
                        ' hours.
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ResultTotal(1) = ResultTotal(0)
                        Else
                            ' Otherwise half the amount is exempt up to the cap. Example: 900 with
                            ' a cap of 500 gives 450 exempt and 450 taxable; 1200 gives 500 exempt
                            ' and 700 taxable.
                            If (ResultTotal(0) / 2) <= ExentoT Then
                                ResultTotal(1) = ResultTotal(0) / 2
                                ResultTotal(2) = ResultTotal(0) / 2
                            Else
                                ResultTotal(1) = ExentoT
                                ResultTotal(2) = ResultTotal(0) - ExentoT
                            End If
                        End If
                    End If
                    Return ResultTotal


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' DESCANSO DE LA SEMANA
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="Dias"></param>
    ''' <param name="MontoAnterior"></param>
    ''' <param name="nExentos"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal Dias As Double, _
                                   ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Double, _
                                   ByVal ExentoUMA As Boolean) As Double()

        Dim ResultTotal(3) As Double
        Dim mExento, ExentoT As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    If Dias > 0 Then

                        mExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ExentoT = (mExento * 5) * nExentos

                        ' A rest day worked pays double the daily salary per day, with no
                        ' eight-hour division. Example: 1 day at 400 gives 800.
                        ResultTotal(0) = .SueldoDiario * 2 * Dias

                        ' At or below the minimum wage the full amount is exempt and the taxable
                        ' slot stays 0.
                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ResultTotal(1) = ResultTotal(0)

                        Else

                            ' Above it, half the amount is exempt up to five base days times
                            ' nExentos, and the rest is taxable.
                            If (ResultTotal(0) / 2) <= ExentoT Then
                                ResultTotal(1) = ResultTotal(0) / 2
                                ResultTotal(2) = ResultTotal(0) / 2
                            Else
                                ResultTotal(1) = ExentoT
                                ResultTotal(2) = ResultTotal(0) - ExentoT
                            End If
                        End If
                    End If
                    Return ResultTotal


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' FESTIVO TRABAJADO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="Dias"></param>
    ''' <param name="MontoAnterior"></param>
    ''' <param name="nExentos"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal Dias As Double, _
                                  ByVal MontoAnterior As Double, _
                                  ByVal nExentos As Double, _
                                  ByVal ExentoUMA As Boolean) As Double()

        Dim ResultTotal(3) As Double
        Dim mExento, ExentoT As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    If Dias > 0 Then
                        mExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Overrides the passed count with the days rounded up to a whole number.
                        ' Example: 1.5 days gives 2, so the cap becomes ten base days; 2 days
                        ' stays 2.
                        nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                        ExentoT = (mExento * 5) * nExentos
                        ' Holiday pay is double the daily salary per day, e.g. 1.5 days at 400
                        ' gives 1200.
                        ResultTotal(0) = .SueldoDiario * 2 * Dias

                        If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ResultTotal(1) = ResultTotal(0)
                        Else

                            ' Above the minimum wage, half of the amount is exempt while it fits
                            ' under the per-day cap. Example: 1200 with a base of 100 and 2 days
                            ' gives a cap of 1000, so 600 is exempt and 600 taxable.
                            If (ResultTotal(0) / 2) <= ExentoT Then
                                ResultTotal(1) = ResultTotal(0) / 2
                                ResultTotal(2) = ResultTotal(0) / 2
                            Else
                                ResultTotal(1) = ExentoT
                                ResultTotal(2) = ResultTotal(0) - ExentoT
                            End If
                        End If
                    End If
                    Return ResultTotal

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' ANTICIPO_SUELDO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Cap1 is read as days of salary advance. When it is zero, Total keeps its
                    ' existing value instead of being recomputed.
                    If .Item("12").Cap1 <> Nothing Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    ' Cap2 is an amount always added on top of the days. Example: 2 days at 300
                    ' plus Cap2 of 100 gives 700.
                    .Item("12").Total += .Item("12").Cap2

                    ' The advance counts fully in gross pay and is fully taxable.
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

#Region "Funciones"
#End Region
End Class
