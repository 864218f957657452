' Computes individual payroll concepts for one worker by reading captured values from the concept
' collection (Cap1, Cap2, Cap3, Capturado) and writing Total, Exento and Gravado back onto the
' same items, looked up by concept code. Most concept methods also add their Total into the "PGR1"
' item, so PGR1 is a running sum that depends on which methods run and how often.
' p_05_DiasPendientes zeroes "DPEND" while P_05B_DEVOLUCION_DIAS adds to it, so the devolution
' only survives if it runs after the pending-days method. The overtime method first merges
' consecutive time entries of the same week, then prices double, triple, holiday, rest-day and
' fixed hours through private helpers. Each helper returns an array of amount, exempt part,
' taxable part and accumulated exemption, and a weekly exemption of five times
' gPARAMS02.UMA_Diario is consumed across them. Every method catches its own exceptions and shows
' them in a message box instead of rethrowing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO
    ''' <summary>
    ''' INICIA CALCULO DE : CUARTOS EXTRAS
    ''' </summary>
    ''' <param name="mTRABAJADOR">Clase de Trabajadores</param>
    ''' <param name="mPERIODO">Clase de Periodos </param>
    ''' <param name="mCONCEPTOS">Coleccion de Conceptos</param>
    ''' <param name="mANUALES">Coleccion de Conceptos Manuales</param>
    ''' <param name="mSALDOS">Coleccion de Saldos</param>
    ''' <param name="mTIEMPoEXTRA">Coleccion de Tiempos Extra</param>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only a captured item is recalculated: Total becomes Cap1 times
                ' gPARAMS02.CuartosExtras plus Cap2, e.g. Cap1 = 2, Cap2 = 50 and a parameter P
                ' give 2P + 50; when Cap1 is 0 the product is skipped and Cap2 is added onto the
                ' Total the item already holds.
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                End If
                ' The whole amount is treated as taxable, and unlike most concepts here this Total
                ' is not added into PGR1.
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With
        Catch ex As Exception
            ' The exception is swallowed after the message, so the caller continues with whatever
            ' values were written before the failure.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' INICIA CALCULO DE : DESPENSA CONTRATO
    ''' </summary>
    ''' <param name="mTRABAJADOR">Clase de Trabajadores</param>
    ''' <param name="mPERIODO">Clase de Periodos </param>
    ''' <param name="mCONCEPTOS">Coleccion de Conceptos</param>
    ''' <param name="mANUALES">Coleccion de Conceptos Manuales</param>
    ''' <param name="mSALDOS">Coleccion de Saldos</param>
    ''' <param name="mTIEMPoEXTRA">Coleccion de Tiempos Extra</param>
    Public Function p_04A_DESPENSA_CONTRATO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Uncaptured items keep the Total they already carry, which is still added into
                ' PGR1 below.
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If
                ' Runs whether or not the item was captured, so PGR1 grows by the current Total on
                ' every call.
                .Item("PGR1").Total += .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_DESPENSA_CONTRATO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' INICIA CALCULO DE : DIAS PENDIENTES
    ''' </summary>
    ''' <param name="mTRABAJADOR">Clase de Trabajadores</param>
    ''' <param name="mPERIODO">Clase de Periodos </param>
    ''' <param name="mCONCEPTOS">Coleccion de Conceptos</param>
    ''' <param name="mANUALES">Coleccion de Conceptos Manuales</param>
    ''' <param name="mSALDOS">Coleccion de Saldos</param>
    ''' <param name="mTIEMPoEXTRA">Coleccion de Tiempos Extra</param>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Both totals start at 0 so that, when neither branch applies, no pending days are
                ' paid; this also discards any DPEND days added earlier, such as by
                ' P_05B_DEVOLUCION_DIAS.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' A captured day count takes precedence over the automatic calculation from the
                ' worker's last movement.
                If .Item("DPEND").Capturado Then
                    Dim CantDpend As Double = .Item("DPEND").Cap1
                    .Item("DPEND").Total = CantDpend
                    .Item("05").Cap1 = CantDpend
                    ' Example: Cap1 = 3 and SueldoDiario = 200 give DPEND Total 3, concept 05 Cap1
                    ' 3 and Total 600.
                    .Item("05").Total = CantDpend * mTRABAJADOR.SueldoDiario
                Else
                    ' Automatic case: the worker had no perception in the previous period and the
                    ' last movement code is "A" or "R"; with VB And/Or all conditions are
                    ' evaluated, not short-circuited.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The movement date must fall inside the previous period, both ends
                        ' inclusive.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            Dim CantDpend As Double
                            ' Days from the movement date up to the start of the current period; a
                            ' movement on the 10th and a period starting on the 15th give 5 days,
                            ' paid at 5 × SueldoDiario.
                            CantDpend = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("DPEND").Total = CantDpend
                            .Item("05").Cap1 = CantDpend
                            .Item("05").Total = CantDpend * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If

                ' Concept 05 is fully taxable and is not added into PGR1 here.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' INICIA CALCULO DE : DESC FESTIVO VAC
    ''' </summary>
    ''' <param name="mTRABAJADOR">Clase de Trabajadores</param>
    ''' <param name="mPERIODO">Clase de Periodos </param>
    ''' <param name="mCONCEPTOS">Coleccion de Conceptos</param>
    ''' <param name="mANUALES">Coleccion de Conceptos Manuales</param>
    ''' <param name="mSALDOS">Coleccion de Saldos</param>
    ''' <param name="mTIEMPoEXTRA">Coleccion de Tiempos Extra</param>
    Public Function P_05A_DESC_FESTIVO_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same pattern as concept 04A: a captured Cap1 replaces Total, otherwise the
                ' existing Total is kept and still added into PGR1.
                If .Item("05A").Capturado Then
                    .Item("05A").Total = .Item("05A").Cap1
                End If
                .Item("PGR1").Total += .Item("05A").Total
                .Item("05A").Exento = 0
                .Item("05A").Gravado = .Item("05A").Total - .Item("05A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_05A_DESC_FESTIVO_VAC : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' INICIA CALCULO DE : DEVOLUCION DE DIAS
    ''' </summary>
    ''' <param name="mTRABAJADOR">Clase de Trabajadores</param>
    ''' <param name="mPERIODO">Clase de Periodos </param>
    ''' <param name="mCONCEPTOS">Coleccion de Conceptos</param>
    ''' <param name="mANUALES">Coleccion de Conceptos Manuales</param>
    ''' <param name="mSALDOS">Coleccion de Saldos</param>
    ''' <param name="mTIEMPoEXTRA">Coleccion de Tiempos Extra</param>
    Public Function P_05B_DEVOLUCION_DIAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured non-zero Cap1 is a day count paid at the daily wage, e.g. 2 days at
                ' 250 give 500; a captured zero clears Total, and an uncaptured item keeps its
                ' Total.
                If .Item("05B").Capturado Then
                    If .Item("05B").Cap1 <> 0 Then
                        .Item("05B").Total = mTRABAJADOR.SueldoDiario * .Item("05B").Cap1
                        ' The returned days are added to the DPEND day counter;
                        ' p_05_DiasPendientes resets that counter, so running it afterwards would
                        ' drop these days.
                        .Item("DPEND").Total += .Item("05B").Cap1
                    Else
                        .Item("05B").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("05B").Total
                .Item("05B").Exento = 0
                .Item("05B").Gravado = .Item("05B").Total - .Item("05B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("P_05B_DEVOLUCION_DIAS : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' INICIA CALCULO DE : DESTAJOS
    ''' </summary>
    ''' <param name="mTRABAJADOR">Clase de Trabajadores</param>
    ''' <param name="mPERIODO">Clase de Periodos </param>
    ''' <param name="mCONCEPTOS">Coleccion de Conceptos</param>
    ''' <param name="mANUALES">Coleccion de Conceptos Manuales</param>
    ''' <param name="mSALDOS">Coleccion de Saldos</param>
    ''' <param name="mTIEMPoEXTRA">Coleccion de Tiempos Extra</param>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' No Capturado check: the first non-zero of Cap1, Cap2, Cap3 wins, e.g. 0, 300,
                ' 100 gives 300; if all are zero the previous Total is left unchanged.
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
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
    ''' INICIA CALCULO DE : NIVELACION DE PUESTO
    ''' </summary>
    ''' <param name="mTRABAJADOR">Clase de Trabajadores</param>
    ''' <param name="mPERIODO">Clase de Periodos </param>
    ''' <param name="mCONCEPTOS">Coleccion de Conceptos</param>
    ''' <param name="mANUALES">Coleccion de Conceptos Manuales</param>
    ''' <param name="mSALDOS">Coleccion de Saldos</param>
    ''' <param name="mTIEMPoEXTRA">Coleccion de Tiempos Extra</param>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    ' Cap1 days at the daily wage plus a fixed Cap2 amount, e.g. 2 days at 200
                    ' plus 50 give 450.
                    .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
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
    ''' INICIA CALCULO DE : DESC DESPENSA
    ''' </summary>
    ''' <param name="mTRABAJADOR">Clase de Trabajadores</param>
    ''' <param name="mPERIODO">Clase de Periodos </param>
    ''' <param name="mCONCEPTOS">Coleccion de Conceptos</param>
    ''' <param name="mANUALES">Coleccion de Conceptos Manuales</param>
    ''' <param name="mSALDOS">Coleccion de Saldos</param>
    ''' <param name="mTIEMPoEXTRA">Coleccion de Tiempos Extra</param>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    ' Each Cap1 unit is worth two daily wages, plus Cap2, e.g. Cap1 = 1, wage 200,
                    ' Cap2 = 0 give 400.
                    .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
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
    ''' INICIA CALCULO DE : HORAS NO TRABAJADAS
    ''' </summary>
    ''' <param name="mTRABAJADOR">Clase de Trabajadores</param>
    ''' <param name="mPERIODO">Clase de Periodos </param>
    ''' <param name="mCONCEPTOS">Coleccion de Conceptos</param>
    ''' <param name="mANUALES">Coleccion de Conceptos Manuales</param>
    ''' <param name="mSALDOS">Coleccion de Saldos</param>
    ''' <param name="mTIEMPoEXTRA">Coleccion de Tiempos Extra</param>
    Public Function p_09_HorasNoTrabajadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("09").Capturado Then
                    If .Item("09").Cap1 <> 0 Then
                        ' Hourly rate is the daily wage over 8 and the result is negative, so it
                        ' lowers PGR1, e.g. wage 240 and 3 hours give -90.
                        .Item("09").Total = ((mTRABAJADOR.SueldoDiario / 8) * .Item("09").Cap1) * -1
                    Else
                        .Item("09").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("09").Total
                .Item("09").Exento = 0
                .Item("09").Gravado = .Item("09").Total - .Item("09").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_09_HorasNoTrabajadas : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' INICIA CALCULO DE : HORAS EXTRAS
    ''' </summary>
    ''' <param name="mTRABAJADOR">Clase de Trabajadores</param>
    ''' <param name="mPERIODO">Clase de Periodos </param>
    ''' <param name="mCONCEPTOS">Coleccion de Conceptos</param>
    ''' <param name="mCONCEPTOSHrs">Coleccion de Tiempos Extra</param>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Without a time-entry collection nothing is reset or computed and every concept keeps its
        ' prior values.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Only these three Totals are reset; Cap1 and Exento of "10" and the items 17,
                    ' 18, 10C, EX17 and EX18 accumulate on top of their current values.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    Dim AcumEx As Double = 0
                    Dim cSALMIN As Double
                    Dim cSemana As Integer
                    Dim ClaseTiempoExtra As CLS_TIEMPoEXTRA

                    ' Working collection holding one accumulator per week, fetched by the week
                    ' number as text.
                    Dim Colleccion As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim ClasesTiempoExtra As CLS_TIEMPoEXTRA

                    ' Counts the input entries, not the weeks; the count is later passed to the
                    ' helpers as the exemption multiplier.
                    Dim PosClases As Integer = 0
                    For Each ClasesTiempoExtra In mCONCEPTOSHrs
                        PosClases += 1
                        ' Grouping relies on entries of the same week being consecutive: cSemana
                        ' starts at 0, so a non-zero week opens a new accumulator, e.g. weeks 1,
                        ' 1, 2 give two accumulators, the first summing two entries.
                        If Not ClasesTiempoExtra.Semana = cSemana Then
                            ClaseTiempoExtra = New CLS_TIEMPoEXTRA
                            ClaseTiempoExtra.ClaveConcepto = ClasesTiempoExtra.Semana.ToString
                        Else
                            ' Same week as the previous entry, so the existing accumulator is
                            ' fetched and the entry's figures are added to it; weeks 1, 2, 1 would
                            ' start a fresh accumulator for the second run of week 1.
                            ClaseTiempoExtra = Colleccion(ClasesTiempoExtra.Semana.ToString)
                        End If
                        With ClaseTiempoExtra
                            .DescansoActuales += ClasesTiempoExtra.DescansoActuales
                            .DescansoAnteriores += ClasesTiempoExtra.DescansoAnteriores
                            .DescansoTotal += ClasesTiempoExtra.DescansoTotal
                            .FestivoActual += ClasesTiempoExtra.FestivoActual
                            .FestivoAnteriores += ClasesTiempoExtra.FestivoAnteriores
                            .FestivoTotal += ClasesTiempoExtra.FestivoTotal
                            .HorasExtraActuales += ClasesTiempoExtra.HorasExtraActuales
                            .HorasExtraAnteriores += ClasesTiempoExtra.HorasExtraAnteriores
                            .HorasExtraTotales += ClasesTiempoExtra.HorasExtraTotales
                            .HorasExtra_fijas += ClasesTiempoExtra.HorasExtra_fijas
                        End With
                        ClaseTiempoExtra.ClavePeriodo = ClasesTiempoExtra.ClavePeriodo
                        ClaseTiempoExtra.Semana = ClasesTiempoExtra.Semana
                        Colleccion.Add(ClaseTiempoExtra)
                        cSemana = ClasesTiempoExtra.Semana
                    Next
                    ' Reused in the pricing loop to detect week changes for resetting AcumEx.
                    cSemana = 0
                    Dim MontoExentoSemanal As Double
                    ' The weekly exemption budget is five times this value, e.g. 100 gives 500.
                    cSALMIN = gPARAMS02.UMA_Diario
                    For Each ClasesTiempoExtra In Colleccion
                        ' The budget is refilled per accumulated week and consumed in order by
                        ' double hours, holidays and rest days.
                        MontoExentoSemanal = cSALMIN * 5
                        ' AcumEx holds the exemption already granted in the current week and is
                        ' passed to the helpers so their cumulative cap can apply.
                        If Not ClasesTiempoExtra.Semana = cSemana Then AcumEx = 0
                        ' With three input entries Exentos is 3, which SUB_DESCANSO_ uses to
                        ' multiply its exemption cap.
                        Dim Exentos As Double = PosClases
                        ' The first 9 hours of a week are doubles and the rest are triples, e.g.
                        ' 12 hours give 9 doubles and 3 triples; both are added onto any values
                        ' already on the accumulator.
                        Dim TopeDobles As Integer = 9
                        Dim Horas As Double
                        Dim vect() As Double
                        With ClasesTiempoExtra
                            .HorasExtraDobles += IIf(ClasesTiempoExtra.HorasExtraActuales >= TopeDobles, TopeDobles, ClasesTiempoExtra.HorasExtraActuales)
                            .HorasExtraTriples += IIf(ClasesTiempoExtra.HorasExtraActuales >= TopeDobles, ClasesTiempoExtra.HorasExtraActuales - TopeDobles, 0)
                        End With
                        ' The flag is read from ClaseTiempoExtra, the variable last assigned in
                        ' the grouping loop; when it is set, every calculation and the cSemana
                        ' update are skipped for this week.
                        If Not ClaseTiempoExtra.IsSemanaTrunca Then
                            ' Returned array: (0) full amount, (1) exempt part, (2) taxable part,
                            ' (3) exemption accumulated for the week up to the cap.
                            vect = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, ClasesTiempoExtra.HorasExtraDobles, 0, Exentos, AcumEx)
                            .Item("10").Cap1 += ClasesTiempoExtra.HorasExtraDobles
                            .Item("10").Total += vect(0)
                            AcumEx += vect(3)

                            Horas = vect(1)
                            ' When the exempt part reaches the remaining budget only the budget is
                            ' exempted and the budget is spent; in this branch the taxable part is
                            ' not added into PGR1. Otherwise, e.g. budget 500 and exempt 300, EX10
                            ' gains 300, PGR1 gains vect(2) and 200 remains.
                            If Horas >= MontoExentoSemanal Then
                                .Item("EX10").Total += MontoExentoSemanal
                                .Item("10").Exento += MontoExentoSemanal
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                MontoExentoSemanal = 0
                            Else
                                .Item("EX10").Total += vect(1)
                                .Item("PGR1").Total += vect(2)
                                .Item("10").Exento += vect(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                MontoExentoSemanal -= vect(1)
                                MontoExentoSemanal = IIf(MontoExentoSemanal <= 0, 0, MontoExentoSemanal)
                            End If

                            ' Triple hours get no exemption, so their full amount, returned in
                            ' vect(2), goes into PGR1.
                            vect = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, ClasesTiempoExtra.HorasExtraTriples)
                            .Item("11").Cap1 += ClasesTiempoExtra.HorasExtraTriples
                            .Item("11").Total += vect(0)
                            .Item("PGR1").Total += vect(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' The holiday result is read with the same array positions as the
                            ' other helpers.
                            vect = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, ClasesTiempoExtra.FestivoActual, 0, Exentos, AcumEx)
                            .Item("17").Cap1 += ClasesTiempoExtra.FestivoActual
                            .Item("17").Total += vect(0)
                            AcumEx += vect(3)
                            Horas = vect(1)
                            ' Three outcomes: the exempt part fills the remaining budget, fits
                            ' inside it, or the budget is already 0, in which case a nonzero
                            ' holiday Total with a positive exempt part records a token 0.01
                            ' exemption.
                            If Horas >= MontoExentoSemanal And MontoExentoSemanal > 0 Then
                                .Item("EX17").Total += MontoExentoSemanal
                                .Item("17").Exento += MontoExentoSemanal
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                MontoExentoSemanal = 0
                            ElseIf Horas > 0 And MontoExentoSemanal > 0 And Horas < MontoExentoSemanal Then
                                .Item("EX17").Total += vect(1)
                                .Item("17").Exento += vect(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                MontoExentoSemanal -= vect(1)
                                MontoExentoSemanal = IIf(MontoExentoSemanal <= 0, 0, MontoExentoSemanal)
                            ' Reached only when the budget is 0 and Horas is positive, since the
                            ' two branches above cover every positive budget.
                            ElseIf .Item("17").Total <> 0 And Horas > 0 Then
                                .Item("EX17").Total += 0.01
                                .Item("17").Exento += 0.01
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                MontoExentoSemanal = 0
                            End If

                            ' Rest days use the same budget logic as holidays, but the helper
                            ' scales its own cap by Exentos.
                            vect = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, ClasesTiempoExtra.DescansoActuales, 0, Exentos, AcumEx)
                            .Item("18").Cap1 += ClasesTiempoExtra.DescansoActuales
                            .Item("18").Total += vect(0)
                            AcumEx += vect(3)
                            Horas = vect(1)
                            If Horas >= MontoExentoSemanal And MontoExentoSemanal > 0 Then
                                .Item("EX18").Total += MontoExentoSemanal
                                .Item("18").Exento += MontoExentoSemanal
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                MontoExentoSemanal = 0
                            ElseIf Horas > 0 And MontoExentoSemanal > 0 And Horas < MontoExentoSemanal Then
                                .Item("EX18").Total += vect(1)
                                .Item("18").Exento += vect(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                MontoExentoSemanal -= vect(1)
                                MontoExentoSemanal = IIf(MontoExentoSemanal <= 0, 0, MontoExentoSemanal)
                            ElseIf .Item("18").Total <> 0 And Horas > 0 Then
                                .Item("EX18").Total += 0.01
                                .Item("18").Exento += 0.01
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                MontoExentoSemanal = 0
                            End If

                            ' Fixed hours use the 7-based helper; their exempt part goes straight
                            ' into EX10 and 10C.Exento without drawing on MontoExentoSemanal, and
                            ' their taxable part is not added to PGR1.
                            vect = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, ClasesTiempoExtra.HorasExtra_fijas, 0, Exentos, AcumEx)
                            .Item("10C").Cap1 += ClasesTiempoExtra.HorasExtra_fijas
                            .Item("10C").Total += vect(0)
                            .Item("EX10").Total += vect(1)
                            .Item("10C").Exento += vect(1)
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                            AcumEx += vect(3)
                            cSemana = ClasesTiempoExtra.Semana
                        End If
                    Next

                    ' EXEN gains the three exemption totals; EX17 and EX18 are not reset by this
                    ' method, so any value they held before the call is included.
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
    ''' Triple pay is three times the hourly rate of daily wage over 8, e.g. wage 240 and 2 hours
    ''' give 180 in both (0) and (2); zero or negative hours leave every position 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                Optional ByVal Horas As Double = 0) As Double()
        ' Declares four elements, indexes 0 to 3, matching the positions the caller reads.
        Dim VEC_HEXTRAS(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    VEC_HEXTRAS(0) = ((.SueldoDiario / 8) * 3) * Horas
                    VEC_HEXTRAS(2) = VEC_HEXTRAS(0)
                    VEC_HEXTRAS(2) = VEC_HEXTRAS(0)
                End If
                ' The result is assigned only at the end of the Try, so an earlier exception
                ' returns Nothing and the caller's vect(0) then fails into its own handler.
                SUB_HORAS_EXTRAS_TRIPLES_01_ = VEC_HEXTRAS
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double pay is twice the hourly rate of daily wage over 8; the exempt part is the whole
    ''' amount for wages at or below UMA_Diario, otherwise half the amount up to 5 × UMA_Diario,
    ''' then limited by what AcumEx has already used.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 Optional ByVal Horas As Double = 0, _
                                 Optional ByVal MontoAnterior As Double = 0, _
                                 Optional ByVal nExentos As Integer = 1, _
                                 Optional ByVal AcumEx As Double = 0) As Double()

        ' Five elements, indexes 0 to 4; index 4 is never written.
        Dim VEC_HEXTRAS(4) As Double

        Try

            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim SalMin As Double = gPARAMS02.UMA_Diario
                        Dim ExtrasExentas As Double = SalMin * 5
                        VEC_HEXTRAS(0) = (((mTRABAJADOR.SueldoDiario / 8) * 2) * Horas)
                        ' For wages at or below UMA_Diario the whole amount is exempt and the
                        ' taxable position stays 0.
                        If mTRABAJADOR.SueldoDiario <= SalMin Then
                            VEC_HEXTRAS(1) = VEC_HEXTRAS(0)
                            VEC_HEXTRAS(3) = VEC_HEXTRAS(0)
                        Else
                            ' Example: wage 400, UMA 100, 10 hours give 1000; half is 500, which
                            ' equals the 500 cap, so 500 is exempt and 500 taxable.
                            If VEC_HEXTRAS(0) / 2 <= ExtrasExentas Then
                                VEC_HEXTRAS(1) = VEC_HEXTRAS(0) / 2
                                VEC_HEXTRAS(2) = VEC_HEXTRAS(0) / 2
                                VEC_HEXTRAS(3) = VEC_HEXTRAS(0) / 2
                            Else
                                VEC_HEXTRAS(1) = ExtrasExentas
                                VEC_HEXTRAS(2) = VEC_HEXTRAS(0) - ExtrasExentas
                                VEC_HEXTRAS(3) = ExtrasExentas
                            End If
                        End If
                        ' Cumulative cap: with AcumEx 200 and 500 more exempt the week would
                        ' exceed 500, so only 300 is exempt and position 3 is set to the cap; the
                        ' taxable position is not adjusted here.
                        If AcumEx + VEC_HEXTRAS(3) > ExtrasExentas Then
                            VEC_HEXTRAS(1) = ExtrasExentas - AcumEx
                            If VEC_HEXTRAS(1) < 0 Then VEC_HEXTRAS(1) = 0
                            VEC_HEXTRAS(3) = ExtrasExentas
                        Else
                            VEC_HEXTRAS(3) = AcumEx + VEC_HEXTRAS(3)
                        End If
                    End If
                End With
                SUB_HORAS_EXTRAS_DOBLES_P_ = VEC_HEXTRAS
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calcula las horas extra fijas
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 Optional ByVal Horas As Double = 0, _
                                 Optional ByVal MontoAnterior As Double = 0, _
                                 Optional ByVal nExentos As Integer = 1, _
                                 Optional ByVal AcumEx As Double = 0) As Double()

        ' Same rules as the double-hours helper, but the hourly rate is daily wage over 7, e.g.
        ' wage 350 and 2 hours give 50 × 2 × 2 = 200.
        Dim VEC_HEXTRAS(4) As Double

        Try

            With mTRABAJADOR
                With mPERIODO
                    ' Zero or negative hours return an all-zero array.
                    If Horas > 0 Then
                        Dim SalMin As Double = gPARAMS02.UMA_Diario
                        Dim ExtrasExentas As Double = SalMin * 5
                        VEC_HEXTRAS(0) = (((mTRABAJADOR.SueldoDiario / 7) * 2) * Horas)
                        If mTRABAJADOR.SueldoDiario <= SalMin Then
                            VEC_HEXTRAS(1) = VEC_HEXTRAS(0)
                            VEC_HEXTRAS(3) = VEC_HEXTRAS(0)
                        Else
                            If VEC_HEXTRAS(0) / 2 <= ExtrasExentas Then
                                VEC_HEXTRAS(1) = VEC_HEXTRAS(0) / 2
                                VEC_HEXTRAS(2) = VEC_HEXTRAS(0) / 2
                                VEC_HEXTRAS(3) = VEC_HEXTRAS(0) / 2
                            Else
                                VEC_HEXTRAS(1) = ExtrasExentas
                                VEC_HEXTRAS(2) = VEC_HEXTRAS(0) - ExtrasExentas
                                VEC_HEXTRAS(3) = ExtrasExentas
                            End If
                        End If
                        ' The cumulative weekly cap is applied exactly as for double hours,
                        ' clamping the exempt part at 0 once AcumEx already exceeds the cap.
                        If AcumEx + VEC_HEXTRAS(3) > ExtrasExentas Then
                            VEC_HEXTRAS(1) = ExtrasExentas - AcumEx
                            If VEC_HEXTRAS(1) < 0 Then VEC_HEXTRAS(1) = 0
                            VEC_HEXTRAS(3) = ExtrasExentas
                        Else
                            VEC_HEXTRAS(3) = AcumEx + VEC_HEXTRAS(3)
                        End If
                    End If
                End With
                SUB_HORAS_EXTRAS_FIJAS_P_ = VEC_HEXTRAS
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest-day pay is two daily wages per day, e.g. wage 300 and 1 day give 600; with UMA 100 and
    ''' nExentos 1 the cap is 500, so half, 300, is exempt and 300 taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         Optional ByVal Dias As Double = 0, _
                         Optional ByVal MontoAnterior As Double = 0, _
                         Optional ByVal nExentos As Double = 1, _
                         Optional ByVal AcumEx As Double = 0) As Double()
        Dim VEC_DESCANSO(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Dias > 0 Then
                        Dim SalMin As Double = gPARAMS02.UMA_Diario
                        ' Unlike the hour helpers, the cap is multiplied by nExentos, e.g. 3 gives
                        ' 1500 for UMA 100.
                        Dim ExtrasExentas As Double = (SalMin * 5) * nExentos
                        VEC_DESCANSO(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias
                        If mTRABAJADOR.SueldoDiario <= SalMin Then
                            VEC_DESCANSO(1) = VEC_DESCANSO(0)
                            VEC_DESCANSO(3) = VEC_DESCANSO(0)
                        Else
                            If VEC_DESCANSO(0) / 2 <= ExtrasExentas Then
                                VEC_DESCANSO(1) = VEC_DESCANSO(0) / 2
                                VEC_DESCANSO(2) = VEC_DESCANSO(0) / 2
                                VEC_DESCANSO(3) = VEC_DESCANSO(0) / 2
                            Else
                                VEC_DESCANSO(1) = ExtrasExentas
                                VEC_DESCANSO(2) = VEC_DESCANSO(0) - ExtrasExentas
                                VEC_DESCANSO(3) = ExtrasExentas
                            End If
                        End If
                        ' The cumulative check uses the scaled cap, so more entries allow a larger
                        ' exemption before clamping.
                        If AcumEx + VEC_DESCANSO(3) > ExtrasExentas Then
                            VEC_DESCANSO(1) = ExtrasExentas - AcumEx
                            If VEC_DESCANSO(1) < 0 Then VEC_DESCANSO(1) = 0
                            VEC_DESCANSO(3) = ExtrasExentas
                        Else
                            VEC_DESCANSO(3) = AcumEx + VEC_DESCANSO(3)
                        End If
                    End If
                End With
                SUB_DESCANSO_ = VEC_DESCANSO
            End With
        Catch ex As Exception
            ' If the exception happens before the array is assigned, the function returns Nothing
            ' to the caller.
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

End Class
