' Computes the earnings concepts of one worker's payroll for one period by rewriting entries of
' the concept collection that the caller passes in. Each function reads its own concept's captured
' values (Cap1 to Cap3 and the Capturado flag) and sets its Total. It then splits that Total into
' Exento and Gravado, adds the taxed part to the PGR1 entry and, where there is an exempt part,
' adds it to EXEN. Several functions also read shared state: gPARAMS02, GetSalarioMinimo_, the
' dbTIPOSINTEGRACION table and gdtDATOsEXTRAS. Call order matters: the vacation premium reads the
' totals of concepts 20 and 20A, and concept 20 changes 02, SEPD and DVAC. Every function catches
' its own errors and shows them in a message box, so a failure can leave some entries updated and
' others not.
Imports System.Data.SqlClient

Partial Public Class CLS_SYVILIA : Implements I_FORMULARIO

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2, Cap3 as the amount, and the whole of it is taxed.
    ''' For example, Cap1 = 0 and Cap2 = 500 gives Total 500 and adds 500 to PGR1. The function
    ''' declares no return value, so callers get their results only through the collection entries.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            ' If all three captures are zero, Total is not reset, so whatever Total the entry
            ' already held is still added to PGR1 below.
            If CONCEPTOS("13").Cap1 <> 0 Then
                CONCEPTOS("13").Total = CONCEPTOS("13").Cap1
            ElseIf CONCEPTOS("13").Cap2 <> 0 Then
                CONCEPTOS("13").Total = CONCEPTOS("13").Cap2
            ElseIf CONCEPTOS("13").Cap3 <> 0 Then
                CONCEPTOS("13").Total = CONCEPTOS("13").Cap3
            End If

            CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("13").Total

            ' Exento is forced to zero, so Gravado always equals Total for this concept.
            CONCEPTOS("13").Exento = 0
            CONCEPTOS("13").Gravado = CONCEPTOS("13").Total - CONCEPTOS("13").Exento

        Catch ex As Exception
            ' The error is only displayed and not rethrown, so payroll processing carries on with
            ' whatever entries were already written.
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-non-zero rule and fully taxed treatment as concept 13, on entry 13A,
    ''' and adds the same amount to PGR1.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("13A").Cap1 <> 0 Then
                CONCEPTOS("13A").Total = CONCEPTOS("13A").Cap1
            ElseIf CONCEPTOS("13A").Cap2 <> 0 Then
                CONCEPTOS("13A").Total = CONCEPTOS("13A").Cap2
            ElseIf CONCEPTOS("13A").Cap3 <> 0 Then
                CONCEPTOS("13A").Total = CONCEPTOS("13A").Cap3
            End If

            CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("13A").Total

            CONCEPTOS("13A").Exento = 0
            CONCEPTOS("13A").Gravado = CONCEPTOS("13A").Total - CONCEPTOS("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Here Cap1 and Cap2 are not alternatives. Cap1 is the taxed part and Cap2 the exempt part,
    ''' and they are summed. For example, Cap1 = 300 and Cap2 = 100 gives Total 400, adds 300 to
    ''' PGR1 and adds 100 to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim g, e As Double
        Try

            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("14").Cap1 <> 0 Then
                g = CONCEPTOS("14").Cap1
            End If
            If CONCEPTOS("14").Cap2 <> 0 Then
                e = CONCEPTOS("14").Cap2
            End If

            CONCEPTOS("14").Total = g + e

            ' Only the taxed part goes to PGR1 and only the exempt part to EXEN, so the Exento and
            ' Gravado set below match exactly what was accumulated.
            CONCEPTOS("PGR1").Total += g
            CONCEPTOS("EXEN").Total += e

            CONCEPTOS("14").Exento = e
            CONCEPTOS("14").Gravado = g

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 shifts at twice the daily wage. For example, 2 shifts at a daily wage of 400 gives
    ''' 2 × 800 = 1600, all of it taxed.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            CONCEPTOS = mCONCEPTOS

            ' Both branches yield Cap1 × 2 × SueldoDiario, because Cap1 = 0 gives zero either way.
            ' The Capturado check therefore does not change the result.
            If CONCEPTOS("15").Capturado = True Then
                If CONCEPTOS("15").Cap1 <> 0 Then
                    CONCEPTOS("15").Total = CONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)

                Else
                    CONCEPTOS("15").Total = 0
                End If
            Else
                CONCEPTOS("15").Total = CONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("15").Total

            CONCEPTOS("15").Exento = 0
            CONCEPTOS("15").Gravado = CONCEPTOS("15").Total - CONCEPTOS("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-non-zero selection as concepts 13 and 22, and the result is fully taxed.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("16").Cap1 <> 0 Then
                CONCEPTOS("16").Total = CONCEPTOS("16").Cap1
            ElseIf CONCEPTOS("16").Cap2 <> 0 Then
                CONCEPTOS("16").Total = CONCEPTOS("16").Cap2
            ElseIf CONCEPTOS("16").Cap3 <> 0 Then
                CONCEPTOS("16").Total = CONCEPTOS("16").Cap3
            End If
            CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("16").Total
            CONCEPTOS("16").Exento = 0
            CONCEPTOS("16").Gravado = CONCEPTOS("16").Total - CONCEPTOS("16").Exento
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The premium is days × daily wage × gPARAMS02.PrimaDominical. Its exempt part is capped at
    ''' one minimum wage per day. That exempt part goes to EX19 and then EXEN, and any excess goes
    ''' to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim TOPE_EXENTO As Double
        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' Nothing is computed unless a day count was captured or the flag is set. Even then,
            ' EX19's existing Total is still added to EXEN at the end.
            If CONCEPTOS("19").Cap1 <> 0 Or CONCEPTOS("19").Cap2 <> 0 Or CONCEPTOS("19").Capturado Then
                ' Cap2 takes priority over Cap1. This branch skips the worker-type, department and
                ' position exclusions that the Cap1 branch applies.
                If CONCEPTOS("19").Cap2 <> 0 Then
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    TOPE_EXENTO = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    ' For example, 2 days at a wage of 1200 with a factor of 0.25 gives 600. A
                    ' minimum wage of 250 caps the exemption at 500, so 100 is taxed. At a wage of
                    ' 400 the premium is 200, which is under the cap and fully exempt.
                    If CONCEPTOS("19").Total > (TOPE_EXENTO * CONCEPTOS("19").Cap2) Then
                        CONCEPTOS("EX19").Total = TOPE_EXENTO * CONCEPTOS("19").Cap2
                        CONCEPTOS("PGR1").Total += (CONCEPTOS("19").Total - (TOPE_EXENTO * CONCEPTOS("19").Cap2))
                        CONCEPTOS("19").Exento = TOPE_EXENTO * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                ElseIf CONCEPTOS("19").Cap1 <> 0 Then

                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, TRABAJADOR.TipoTrabajador.Trim) <> 0 Then Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, TRABAJADOR.ClaveDepartamento.Trim) <> 0 Then Exit Function
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, TRABAJADOR.ClavePuesto.Trim) <> 0 Then Exit Function

                    ' Uses the same formula and per-day cap as the Cap2 branch, with Cap1 days.
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    TOPE_EXENTO = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                    If CONCEPTOS("19").Total > (TOPE_EXENTO * CONCEPTOS("19").Cap1) Then
                        CONCEPTOS("EX19").Total = TOPE_EXENTO * CONCEPTOS("19").Cap1
                        CONCEPTOS("PGR1").Total += (CONCEPTOS("19").Total - (TOPE_EXENTO * CONCEPTOS("19").Cap1))
                        CONCEPTOS("19").Exento = TOPE_EXENTO * CONCEPTOS("19").Cap1
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If

                End If
            End If
            ' Runs on every path that reaches it, including the one where nothing was computed. In
            ' that case EX19 keeps its previous Total.
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets vacation pay to days × daily wage. Only Cap1 also records the day count in DVAC; Cap2
    ''' and Cap3 produce an amount without touching DVAC.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS, TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("20").Cap1 <> 0 Then
                CONCEPTOS("20").Total = CONCEPTOS("20").Cap1 * TRABAJADOR.SueldoDiario
                CONCEPTOS("DVAC").Total = CONCEPTOS("20").Cap1
            ElseIf CONCEPTOS("20").Cap2 <> 0 Then
                CONCEPTOS("20").Total = CONCEPTOS("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf CONCEPTOS("20").Cap3 <> 0 Then
                CONCEPTOS("20").Total = CONCEPTOS("20").Cap3 * mTRABAJADOR.SueldoDiario
            Else
                ' With nothing captured, any DVAC days already in the collection drive the
                ' payment. If DVAC is zero, the Total of concept 20 is left as it was.
                If CONCEPTOS("DVAC").Total > 0 Then
                    CONCEPTOS("20").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("DVAC").Total
                End If
            End If
            '--sólo calcular si es diferente de cero para que no pierda los días originales
            If CONCEPTOS("DVAC").Total > 0 Then
                ' Adds one day for every six vacation days to 02.Cap1. For example, DVAC = 12 adds
                ' 2, and the same number of days is added to SEPD.
                CONCEPTOS("02").Cap1 += CONCEPTOS("DVAC").Total / 6
                ' The daily wage is multiplied by the whole updated Cap1, not only by the days
                ' just added. If Cap1 was already 3 and 2 days are added, 5 × SueldoDiario is
                ' added to the Total.
                CONCEPTOS("02").Total += TRABAJADOR.SueldoDiario * CONCEPTOS("02").Cap1
                CONCEPTOS("SEPD").Total += CONCEPTOS("02").Cap1
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("20").Total

            CONCEPTOS("20").Exento = 0
            CONCEPTOS("20").Gravado = CONCEPTOS("20").Total - CONCEPTOS("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' If the concept was captured, pays Cap1 days at the daily wage or the flat amount in Cap2.
    ''' Otherwise it pays the vacation days earned from the last anniversary up to the termination
    ''' date. Either way the result is fully taxed.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim DIAS_PRIMA, DIAS_V As Integer
        Dim F As Date
        Dim PROP_DIAS_V, PROP As Double
        Dim SUELDO_VACACION_PROP, PRIMA As Double
        Try
            If CONCEPTOS("20A").Capturado Then
                If CONCEPTOS("20A").Cap1 <> 0 Then
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap1 * TRABAJADOR.SueldoDiario
                ElseIf CONCEPTOS("20A").Cap2 <> 0 Then
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap2
                Else
                    CONCEPTOS("20A").Total = 0
                End If
                CONCEPTOS("PGR1").Total += CONCEPTOS("20A").Total
                CONCEPTOS("20A").Exento = 0
                CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
            Else

                ' F is the anniversary date returned by fnUltimoAniversario for the hire date.
                F = fnUltimoAniversario(TRABAJADOR.FechaIngreso)

                ' Ensures the counting window starts on or before the termination date, by
                ' stepping back one year when the anniversary falls after it.
                If TRABAJADOR.FechaBaja < F Then
                    F = DateAdd(DateInterval.Year, -1, F)
                End If

                ' The +1 makes the count inclusive of both ends. For example, termination 89 days
                ' after F gives 90 worked days.
                DIAS_V = CInt(DateDiff(DateInterval.Day, F, TRABAJADOR.FechaBaja, FirstDayOfWeek.Sunday,
                                    FirstWeekOfYear.Jan1) + 1)
                ' For example, 12 days of entitlement over 90 worked days gives 12 / 365 × 90 ≈
                ' 2.959 days. At a daily wage of 400 that pays about 1183.56.
                PROP_DIAS_V = TRABAJADOR.PrestacionVacaciones / 365
                PROP = PROP_DIAS_V * DIAS_V ' ** días proporcionales por trabajados
                SUELDO_VACACION_PROP = PROP * TRABAJADOR.SueldoDiario
                PRIMA = (SUELDO_VACACION_PROP + CONCEPTOS("20A").Total) * (TRABAJADOR.PrestacionPrimaVacacional / 100)

                ' Cap1 is overwritten with the computed proportional days, replacing any captured
                ' value.
                CONCEPTOS("20A").Cap1 = PROP
                CONCEPTOS("20A").Total = SUELDO_VACACION_PROP
                CONCEPTOS("PGR1").Total += SUELDO_VACACION_PROP

                CONCEPTOS("20A").Exento = 0
                CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The gPARAMS02.TipoPrimaVacacional switch picks the method: "P" for proportional, "A" for
    ''' anniversary. Any other value computes nothing, and EX21 and EXEN are left unchanged.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

        Try

            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vacation premium and then limits its exempt part to 15 minimum-wage days per
    ''' year. Within a year the limit is reduced by what EX21 has already accumulated. The
    ''' uncaptured case reads the totals of concepts 20 and 20A, so those must run first.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim C As CLS_CONCEPTO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim TOPE_EXENTO As Double
        Dim NUEVO_TOPE_EXENTO As Double
        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            CONCEPTOSANUALES = mCONCEPTOSANUALES

            ' For example, a minimum wage of 250 gives a yearly exempt limit of 3750.
            TOPE_EXENTO = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15 '** 15 días al salario minimo


            '******* prima calculada (se realizará solo si no esta capturado el concepto en la entrada de movimientos)
            If CONCEPTOS("21").Capturado Then
                ' Cap1 means days paid at 25% of the daily wage. Cap2 is a flat amount. Cap3 is a
                ' percentage applied to the vacation totals of 20 and 20A. When the flag is set
                ' but all three are zero, the premium is zero.
                If CONCEPTOS("21").Cap1 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * 0.25
                ElseIf CONCEPTOS("21").Cap2 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap2
                ElseIf CONCEPTOS("21").Cap3 <> 0 Then
                    CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (CONCEPTOS("21").Cap3 / 100)
                Else

                    CONCEPTOS("21").Total = 0

                End If
            Else
                ' VACACIONES
                CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * 0.25
            End If

            ' With the annual collection available, the limit is whatever remains this year.
            ' Without it, the full 15-day limit applies to this payment alone.
            If Not CONCEPTOSANUALES Is Nothing Then
                C = CONCEPTOSANUALES("EX21")
                If PERIODO.IsAnioInicio Then
                    NUEVO_TOPE_EXENTO = TOPE_EXENTO
                Else
                    ' For example, 3750 − 3000 already exempted leaves 750. A premium of 1000 then
                    ' has 750 exempt and adds 250 to PGR1.
                    NUEVO_TOPE_EXENTO = TOPE_EXENTO - C.AcumuladoAnual
                End If
                ' Clamping at zero makes a fully used limit tax the whole premium, instead of
                ' producing a negative exemption.
                If NUEVO_TOPE_EXENTO < 0 Then
                    NUEVO_TOPE_EXENTO = 0
                End If
                ' When the remaining limit equals the Total, the else branch runs. It exempts the
                ' same amount and adds 0 to PGR1, so the outcome matches.
                If NUEVO_TOPE_EXENTO > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = NUEVO_TOPE_EXENTO
                    CONCEPTOS("PGR1").Total += (CONCEPTOS("21").Total - NUEVO_TOPE_EXENTO)
                    CONCEPTOS("21").Exento = NUEVO_TOPE_EXENTO
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            Else
                ' A zero or negative Total falls to the else branch, which copies it to EX21 and
                ' Exento unchanged.
                If TOPE_EXENTO < CONCEPTOS("21").Total And CONCEPTOS("21").Total > 0 Then
                    CONCEPTOS("EX21").Total = TOPE_EXENTO
                    CONCEPTOS("PGR1").Total += (CONCEPTOS("21").Total - TOPE_EXENTO)
                    CONCEPTOS("21").Exento = TOPE_EXENTO
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If

            End If
            ' EX21 carries this period's exempt premium into EXEN on every path, including when no
            ' annual collection was given.
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation premium only in the period containing the hire anniversary. The vacation
    ''' days and premium percentage come from the worker type and years of service. The same annual
    ''' 15-minimum-wage exemption limit as the proportional method then applies.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim DIAS_V As Integer = 0
        Dim FECHA_INGRESO As Date
        Dim DIAS As Double
        Dim C As CLS_CONCEPTO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim TOPE_EXENTO As Double
        Dim NUEVO_TOPE_EXENTO As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim ANIVERSARIO As Date
        Try

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOSANUALES = mCONCEPTOSANUALES

            ' Calculated before the anniversary test, but used only when this period contains the
            ' anniversary.
            TOPE_EXENTO = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15 '** 15 días al salario minimo

            ' A default (empty) hire date falls back to FechaAlta.
            FECHA_INGRESO = IIf(TRABAJADOR.FechaIngreso = Nothing, TRABAJADOR.FechaAlta, TRABAJADOR.FechaIngreso)

            ' This branch runs only when the hire date precedes the period and the first hire
            ' anniversary on or after the period start (29 February maps to 28 February in
            ' non-leap years) falls within the period. In any other period this function adds
            ' only the existing EX21 total to EXEN.
            ANIVERSARIO = FECHA_INGRESO.Date.AddYears(PERIODO.FechaInicial.Year - FECHA_INGRESO.Year)
            If ANIVERSARIO < PERIODO.FechaInicial Then ANIVERSARIO = FECHA_INGRESO.Date.AddYears(PERIODO.FechaInicial.Year - FECHA_INGRESO.Year + 1)
            If FECHA_INGRESO < PERIODO.FechaInicial And PERIODO.FechaInicial <= ANIVERSARIO And PERIODO.FechaFinal >= ANIVERSARIO Then
                ' Years of service are counted up to two months before the period start, divided
                ' by 365, truncated, and then increased by one. For example, 1800 days gives 4.93,
                ' truncated to 4, so the lookup uses 5.
                DIAS = (DateDiff(DateInterval.Day, FECHA_INGRESO, PERIODO.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365)
                DIAS = CDbl(Decimal.Truncate(CDec(DIAS)))
                DIAS += 1

                Dim DataRow As DataRow()
                ' Single quotes in the worker type are doubled so that the DataTable.Select filter
                ' stays well formed. The seniority value is compared as a quoted string.
                DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & DIAS & "'")
                Dim PORCENTAJE As Integer = 0
                ' If no row matches, the days and the percentage both stay zero, so the premium
                ' comes out as 0 and the exemption logic below records zero.
                If DataRow.Length > 0 Then
                    DIAS_V = DataRow(0)("dias_vacaciones")
                    PORCENTAJE = DataRow(0)("porcentaje_prima")
                End If
                ' For example, 14 days at a wage of 400 with a 25% premium gives 14 × 400 × 0.25 =
                ' 1400.
                CONCEPTOS("21").Total = DIAS_V * TRABAJADOR.SueldoDiario * (PORCENTAJE / 100)
                ' The cap logic matches the proportional method exactly. A change to one usually
                ' has to be made in the other as well.
                If Not CONCEPTOSANUALES Is Nothing Then
                    C = CONCEPTOSANUALES("EX21")
                    If PERIODO.IsAnioInicio Then
                        NUEVO_TOPE_EXENTO = TOPE_EXENTO
                    Else
                        NUEVO_TOPE_EXENTO = TOPE_EXENTO - C.AcumuladoAnual
                    End If
                    If NUEVO_TOPE_EXENTO < 0 Then
                        NUEVO_TOPE_EXENTO = 0
                    End If
                    If NUEVO_TOPE_EXENTO > CONCEPTOS("21").Total Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        CONCEPTOS("EX21").Total = NUEVO_TOPE_EXENTO
                        CONCEPTOS("PGR1").Total += (CONCEPTOS("21").Total - NUEVO_TOPE_EXENTO)
                        CONCEPTOS("21").Exento = NUEVO_TOPE_EXENTO
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If
                Else
                    If TOPE_EXENTO < CONCEPTOS("21").Total And CONCEPTOS("21").Total > 0 Then
                        CONCEPTOS("EX21").Total = TOPE_EXENTO
                        CONCEPTOS("PGR1").Total += (CONCEPTOS("21").Total - TOPE_EXENTO)
                        CONCEPTOS("21").Exento = TOPE_EXENTO
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If
                End If
            End If
            ' Runs even when this period holds no anniversary, so EX21's existing Total is still
            ' added to EXEN.
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays a captured premium either as days × daily wage × percentage, which needs both Cap1 and
    ''' Cap2 to be non-zero, or as the flat amount in Cap3. The whole amount is taxed.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            '*********** PRIMA VACACIONAL CAPTURADA EN ENTRADA/SALIDA DE MOVIMIENTOS 
            If CONCEPTOS("21A").Capturado Then
                ' For example, Cap1 = 10 days and Cap2 = 25 at a wage of 400 gives 10 × 400 × 0.25
                ' = 1000. Cap1 alone, without Cap2, falls through to the Cap3 check.
                If CONCEPTOS("21A").Cap1 <> 0 AndAlso CONCEPTOS("21A").Cap2 <> 0 Then
                    CONCEPTOS("21A").Total = CONCEPTOS("21A").Cap1 * TRABAJADOR.SueldoDiario * (CONCEPTOS("21A").Cap2 / 100)
                ElseIf CONCEPTOS("21A").Cap3 <> 0 Then
                    CONCEPTOS("21A").Total = CONCEPTOS("21A").Cap3
                End If
            End If

            ' When the concept was not captured, or no branch applied, the entry's existing Total
            ' is still added to PGR1.
            CONCEPTOS("PGR1").Total += CONCEPTOS("21A").Total

            CONCEPTOS("21A").Exento = 0
            CONCEPTOS("21A").Gravado = CONCEPTOS("21A").Total - CONCEPTOS("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2, Cap3 as the amount, fully taxed. All zeros leave the
    ''' existing Total in place, and it is still added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("22").Cap1 <> 0 Then
                CONCEPTOS("22").Total = CONCEPTOS("22").Cap1
            ElseIf CONCEPTOS("22").Cap2 <> 0 Then
                CONCEPTOS("22").Total = CONCEPTOS("22").Cap2
            ElseIf CONCEPTOS("22").Cap3 <> 0 Then
                CONCEPTOS("22").Total = CONCEPTOS("22").Cap3
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("22").Total

            CONCEPTOS("22").Exento = 0
            CONCEPTOS("22").Gravado = CONCEPTOS("22").Total - CONCEPTOS("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays a per-day amount for the DVIG days. The rate is either the captured Cap1 or the
    ''' worker's vales_despensa from gdtDATOsEXTRAS, divided by the days in the pay period. The
    ''' result is fully taxed.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DATAROW() As DataRow
        Dim DIAS_QUINCENA As Integer
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim VALES As Double

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            ' A period category starting with "S" counts 7 days; every other category counts 15.
            DIAS_QUINCENA = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 7, 15)

            If CONCEPTOS("23").Capturado Then
                If CONCEPTOS("23").Cap1 <> 0 Then
                    ' For example, Cap1 = 1500 over 15 days with DVIG = 12 gives 100 × 12 = 1200.
                    ' A zero Cap1 leaves Total unchanged.
                    CONCEPTOS("23").Total = (CONCEPTOS("23").Cap1 / DIAS_QUINCENA) * CONCEPTOS("DVIG").Total
                End If
            Else
                ' Single quotes in the worker key are doubled for the Select filter. If no row is
                ' found, Total keeps its previous value.
                DATAROW = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                If DATAROW.Length > 0 Then
                    ' A null vales_despensa counts as zero, which makes the payment zero.
                    VALES = IIf(Not IsDBNull(DATAROW(0)("vales_despensa")), DATAROW(0)("vales_despensa"), 0)
                    VALES /= DIAS_QUINCENA
                    CONCEPTOS("23").Total = VALES * CONCEPTOS("DVIG").Total
                End If
            End If

            ' Whichever source set the Total, the whole amount is added to PGR1 and none of it is
            ' exempt.
            CONCEPTOS("PGR1").Total += CONCEPTOS("23").Total

            CONCEPTOS("23").Exento = 0
            CONCEPTOS("23").Gravado = CONCEPTOS("23").Total - CONCEPTOS("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
