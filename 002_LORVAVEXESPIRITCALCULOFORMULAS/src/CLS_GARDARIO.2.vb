' Computes earning concepts for one worker in one pay period. Each method reads captured inputs
' (Capturado and Cap1 to Cap3) from the concept collection, keyed by concept code, and writes
' Total, Exento and Gravado back into the same entries. The taxable part is added into the PGR1
' total and the exempt part into EXEN, so a method run twice on one collection counts its amount
' twice. Some concepts read results of others: p_20_VACACIONES_ sets DVAC and raises 02 and SEPD,
' and the proportional vacation premium reads the totals of 20 and 20A, so it must run after them.
' Exempt ceilings come from GetSalarioMinimo_ multiplied by a number of days.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_LAYOUT
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.REPORTES

Partial Public Class CLS_GARDARIO
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO


#Region "LORVAVEX CODE"

#Region "PERCEPCIONES"
    ' 13 Gratificación de Aguinaldo
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' The first nonzero of Cap1, Cap2 and Cap3 becomes Total, checked in that order.
                ' If all three are zero, Total keeps whatever value it already held. Example: Cap1
                ' 0, Cap2 500, Cap3 900 gives Total 500.
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If
                ' Exento is fixed at zero, so the whole Total is taxable and all of it goes into
                ' PGR1.
                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            Catch ex As Exception
                ' Any exception is shown in a message box and the function returns, keeping
                ' whichever fields were already written before the failure.
                MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
            End Try
        End With
    End Function

    ' 13A Gratificación de Aguinaldo Especial
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Same first-nonzero rule as concept 13: Cap1, then Cap2, then Cap3. All of it is
                ' taxable and added to PGR1.
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            Catch ex As Exception
                MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mExento As Double = 0
        Dim mGravado As Double = 0
        With mCONCEPTOS
            Try
                ' Cap1 is read as the taxable amount and Cap2 as the exempt amount, and both may
                ' be set at once. Example: Cap1 1000 and Cap2 200 give Total 1200, PGR1 +1000 and
                ' EXEN +200.
                If Not .Item("14").Cap1 = 0 Then
                    mGravado = .Item("14").Cap1
                End If
                If Not .Item("14").Cap2 = 0 Then
                    mExento = .Item("14").Cap2
                End If
                .Item("14").Total = mGravado + mExento
                .Item("PGR1").Total += mGravado
                .Item("EXEN").Total += mExento
                .Item("14").Exento = mExento
                .Item("14").Gravado = mGravado
            Catch ex As Exception
                MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
            End Try
        End With
    End Function

    ' 15 Pago por Turnos Dobles
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Each unit in Cap1 pays twice the daily wage. Example: Cap1 3 and SueldoDiario
                ' 250 give 3 × 500 = 1500. A zero Cap1 yields a Total of zero.
                If .Item("15").Capturado Then
                    If Not .Item("15").Cap1 = 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            Catch ex As Exception
                MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Same first-nonzero rule over Cap1, Cap2 and Cap3. The result is fully taxable.
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If
                .Item("PGR1").Total += .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            Catch ex As Exception
                MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DV As Double
        With mCONCEPTOS
            Try
                ' Entered only when Cap1 or Cap2 is nonzero or the concept is captured. Cap2 takes
                ' priority over Cap1, and the Cap2 path skips the worker type, department and
                ' position exclusions.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                    If .Item("19").Cap2 <> 0 Then
                        ' Total is days × daily wage × PrimaDominical factor, and the exempt part
                        ' is capped at one GetSalarioMinimo_ value per day. Example: Cap2 2,
                        ' SueldoDiario 400, factor 0.25 and DV 80 give Total 200 and cap 160, so
                        ' EX19 160, PGR1 +40 and Gravado 40.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        DV = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If .Item("19").Total > DV * .Item("19").Cap2 Then
                            .Item("EX19").Total = DV * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (DV * .Item("19").Cap2)
                            .Item("19").Exento = DV * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        'SI NO ESTA EN LA SIGUIENTE CONDICION
                        'SE PAGA NORMALMENTE (TABLA CONCEPTOS "NO PAGA PRIMA DOMINICAL")
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) Then Exit Function

                        ' Same computation as the Cap2 path, using Cap1 as the number of days. If
                        ' the Total does not exceed the ceiling, the whole Total is exempt.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        DV = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If .Item("19").Total > DV * .Item("19").Cap1 Then
                            .Item("EX19").Total = DV * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (DV * .Item("19").Cap1)
                            .Item("19").Exento = DV * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
                ' EX19.Total is added even when this call did not set it, so a value already held
                ' by EX19 is carried into EXEN.
                .Item("EXEN").Total += .Item("EX19").Total
            Catch ex As Exception
                MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Cap1, Cap2 and Cap3 are each a number of days paid at the daily wage, but only
                ' Cap1 is copied into DVAC. When all three are zero and DVAC is already positive,
                ' DVAC days are paid instead. Example: Cap1 5 and SueldoDiario 300 give 1500 and
                ' DVAC 5.
                If .Item("20").Cap1 <> 0 Then
                    .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("DVAC").Total = .Item("20").Cap1
                ElseIf .Item("20").Cap2 <> 0 Then
                    .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("20").Cap3 <> 0 Then
                    .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("DVAC").Total > 0 Then
                    .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                End If

                'Actualizar la Prima Vacacional con los Dias efectivamente pagados
                If .Item("DVAC").Total > 0 Then
                    ' This adds DVAC/6 to Cap1 of 02, and the next two lines add only this
                    ' increment to 02.Total and SEPD. Example: DVAC 12 and SueldoDiario 300
                    ' give Cap1 +2, 02.Total +600 and SEPD +2. This must
                    ' follow the branch above, since Cap1 of 20 may have just set DVAC.
                    .Item("02").Cap1 += .Item("DVAC").Total / 6
                    .Item("02").Total += mTRABAJADOR.SueldoDiario * (.Item("DVAC").Total / 6)
                    .Item("SEPD").Total += .Item("DVAC").Total / 6
                End If

                ' Vacation pay is fully taxable.
                .Item("PGR1").Total += .Item("20").Total
                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            Catch ex As Exception
                MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCRIPCION: Devolver la proporcion de dias de Vacaciones dependiendo la fecha de baja y aniversario
        '** PARAMETROS REQUERIDOS : PrestacionVacaciones ,PrestacionPrimaVacacional , FechaIngreso
        With mCONCEPTOS       'ACTUAL
            Dim dDiasVacaciones, dSueldoXDia, dTotal, dPrimaVacacional As Double
            Dim nDias As Integer
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Try
                ' When captured, Cap1 is days at the daily wage and Cap2 is a direct amount. If
                ' neither is set, Total is zero.
                If .Item("20A").Capturado = True Then
                    If Not .Item("20A").Cap1 = 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * oTrabajador.SueldoDiario
                    ElseIf Not .Item("20A").Cap2 = 0 Then
                        .Item("20A").Total = .Item("20A").Cap2
                    Else
                        .Item("20A").Total = 0
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    Dim dUltimoAniversario As Date = fnUltimoAniversario(oTrabajador.FechaIngreso)
                    ' If the leaving date falls before the computed anniversary, the start moves
                    ' back one year, so days are counted from the anniversary preceding the
                    ' leaving date.
                    If oTrabajador.FechaBaja < dUltimoAniversario Then dUltimoAniversario = DateAdd(DateInterval.Year, -1, dUltimoAniversario)
                    ' The +1 counts both end dates. Example: anniversary 1 March and FechaBaja 30
                    ' March give 30 days.
                    nDias = DateDiff(DateInterval.Day, dUltimoAniversario, oTrabajador.FechaBaja) + 1
                    ' Despite its name, dSueldoXDia holds vacation days earned per calendar day.
                    ' Example: PrestacionVacaciones 12 over 73 days gives 2.4 days, which at
                    ' SueldoDiario 500 is a Total of 1200.
                    dSueldoXDia = oTrabajador.PrestacionVacaciones / 365
                    dDiasVacaciones = dSueldoXDia * nDias
                    dTotal = dDiasVacaciones * oTrabajador.SueldoDiario
                    dPrimaVacacional = (dTotal + .Item("20A").Total) * (oTrabajador.PrestacionPrimaVacacional / 100)
                    ' Cap1 is overwritten with the fractional days computed, so after this call it
                    ' holds a result rather than a captured input.
                    .Item("20A").Cap1 = dDiasVacaciones
                    .Item("20A").Total = dTotal
                    .Item("PGR1").Total += dTotal
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'DESCRIPCION: Calcular la Prima Vacacional del Trabajador, checar que no exceda el limite de 15AR exento
        '** PARAMETROS REQUERIDOS : PrestacionPrimaVacacional
        Try          'PROCESO 1 Proporcion
            With mCONCEPTOS       'ACTUAL
                'tablas de UMA
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'PRIMA VACACIONAL PROPORCIONAL AL PERIODO DE PAGO
        Try
            With mCONCEPTOS       'ACTUAL
                Dim YY As CLS_CONCEPTO
                Dim dQuincena As Double
                Dim dExentoRestante As Double
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPeriodo As CLS_PERIODO = mPERIODO

                'EXENTO..COMO EN INTEGRACIONES -------------------------------------------------
                'calcular prima vacacional exenta en quincena
                dQuincena = GetSalarioMinimo_(oTrabajador, oPeriodo) * 15
                ' When captured, Cap1 is days at 25% of the daily wage, Cap2 is a direct amount,
                ' and Cap3 is a percentage of vacation paid (20 plus 20A). Otherwise 25% of that
                ' vacation pay is used. Example: 20 Total 1500 and 20A 0 give 375.
                If .Item("21").Capturado Then
                    If Not .Item("21").Cap1 = 0 Then
                        .Item("21").Total = .Item("21").Cap1 * oTrabajador.SueldoDiario * 0.25
                    ElseIf Not .Item("21").Cap2 = 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf Not .Item("21").Cap3 = 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                End If

                'inicio anual al aniversario
                If Not mCONCEPTOSANUALES Is Nothing Then
                    YY = mCONCEPTOSANUALES.Item("EX21")
                    If oPeriodo.IsAnioInicio Then
                        dExentoRestante = dQuincena
                    Else
                        dExentoRestante = dQuincena - YY.AcumuladoAnual
                    End If
                    If dExentoRestante < 0 Then dExentoRestante = 0
                    ' The test is strictly greater. When the remaining exemption equals Total, the
                    ' else branch gives the same split: all exempt, nothing added to PGR1.
                    If dExentoRestante > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = dExentoRestante
                        .Item("PGR1").Total += .Item("21").Total - dExentoRestante
                        .Item("21").Exento = dExentoRestante
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    '   NO EXCEDER LO QUE DICE EL LIMITE EXCENTO EXTRAORDINARIO DEL PERIODO DE ENERO
                    If dQuincena < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = dQuincena
                        .Item("PGR1").Total += .Item("21").Total - dQuincena
                        .Item("21").Exento = dQuincena
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If


                ' EXEN receives the exempt premium of this period, which is Total or the capped
                ' amount, whichever is smaller.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'PRIMA VACACIONAL CON ENTRADA AL ANIVERSARIO DEL PERIODO DE PAGO
        Dim aniversarios As Double
        Dim XX As DataRow()
        Dim diasVac As Integer = 0
        Dim pVac As Integer = 0
        Dim dUMA_Quincena As Double
        Try
            With mCONCEPTOS         'ACTUAL
                Dim YY As CLS_CONCEPTO
                Dim dFechaIngreso As Date
                Dim dExentoRestante As Double
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPeriodo As CLS_PERIODO = mPERIODO

                'EXENTO..COMO EN INTEGRACIONES -------------------------------------------------
                dUMA_Quincena = GetSalarioMinimo_(oTrabajador, oPeriodo) * 15
                ' An ingreso date equal to the Date default value falls back to FechaAlta.
                dFechaIngreso = IIf(oTrabajador.FechaIngreso = #12:00:00 AM#, oTrabajador.FechaAlta, oTrabajador.FechaIngreso)

                ' The anniversary is built from day and month of ingreso in the year of the
                ' period start, or of the period end when the period crosses new year. An
                ' ingreso on 29 February makes New Date throw in non-leap years, and the Catch
                ' shows the message.
                Dim dAniversario As Date = New Date(oPeriodo.FechaInicial.Year, dFechaIngreso.Month, dFechaIngreso.Day)
                If dAniversario < oPeriodo.FechaInicial Then dAniversario = New Date(oPeriodo.FechaFinal.Year, dFechaIngreso.Month, dFechaIngreso.Day)
                ' The premium is computed only when the worker entered before the period start and
                ' the anniversary falls inside the period. Otherwise 21 keeps its prior values,
                ' and only EX21 is added to EXEN.
                If dFechaIngreso < oPeriodo.FechaInicial And oPeriodo.FechaInicial <= dAniversario And oPeriodo.FechaFinal >= dAniversario Then    'Periodo de pago es igual a la fecha de ingreso o aniversario
                    ' Seniority counts days from ingreso to two months before the period start,
                    ' divides by 365, truncates and adds 1. Example: ingreso 10 Jun 2019 and
                    ' period start 5 Jun 2024 give 1761 days, 4.82, then 4, then 5.
                    aniversarios = DateDiff(DateInterval.Day, dFechaIngreso, (CDate(oPeriodo.FechaInicial).AddMonths(-2))) / 365
                    aniversarios = Decimal.Truncate(aniversarios)
                    aniversarios = aniversarios + 1
                    ' Single quotes in the worker type are doubled so the DataTable filter
                    ' expression stays well formed. The filter compares antiguedad against the
                    ' seniority number written as text.
                    XX = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & aniversarios & "'")
                    ' If no row matches, diasVac and pVac stay zero and the premium is zero. The
                    ' variables are Integer, so fractional table values are rounded on assignment.
                    If XX.Length > 0 Then
                        diasVac = XX(0)("dias_vacaciones")
                        pVac = XX(0)("porcentaje_prima")
                    End If

                    ' Example: 12 vacation days, SueldoDiario 400 and 25 percent give (12 × 400) ×
                    ' 0.25 = 1200.
                    .Item("21").Total = (diasVac * oTrabajador.SueldoDiario) * (pVac / 100)

                    ' The exemption split follows the same rules as the proportional method: the
                    ' yearly remainder with the annual collection, or the single-period ceiling
                    ' without it.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        YY = mCONCEPTOSANUALES.Item("EX21")

                        If oPeriodo.IsAnioInicio Then
                            dExentoRestante = dUMA_Quincena
                        Else
                            dExentoRestante = dUMA_Quincena - YY.AcumuladoAnual
                        End If

                        If dExentoRestante < 0 Then dExentoRestante = 0

                        If dExentoRestante > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = dExentoRestante
                            .Item("PGR1").Total += .Item("21").Total - dExentoRestante
                            .Item("21").Exento = dExentoRestante
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        If dUMA_Quincena < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = dUMA_Quincena
                            .Item("PGR1").Total += .Item("21").Total - dUMA_Quincena
                            .Item("21").Exento = dUMA_Quincena
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' As in the proportional method, EXEN receives EX21 whether or not the anniversary
                ' test passed in this call.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 as days and Cap2 as a percentage must both be nonzero. Failing that, Cap3
                ' is taken as a direct amount. Example: 6 days, SueldoDiario 500 and 25 percent
                ' give 750.
                If .Item("21A").Capturado Then
                    If Not .Item("21A").Cap1 = 0 AndAlso Not .Item("21A").Cap2 = 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf Not .Item("21A").Cap3 = 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                ' No exemption applies to this concept. If it is not captured, its existing Total
                ' is still added to PGR1 in full.
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mCONCEPTOS
            Try
                ' Same first-nonzero rule over Cap1, Cap2 and Cap3. The result is fully taxable.
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            Catch ex As Exception
                MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim A As DataRow()
        Dim dNUMDIAS As Integer
        Dim dVALE_DES As Double
        Dim oPeriodo As CLS_PERIODO = mPERIODO
        Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS
            Try
                ' A Categoria starting with "S" divides by 7, and any other category divides by
                ' 15. The per-day amount is then multiplied by the DVIG days.
                dNUMDIAS = IIf(Mid(oPeriodo.Categoria, 1, 1) = "S", 7, 15)

                ' A captured Cap1 is an amount per pay period, converted to a daily amount and
                ' multiplied by DVIG. Example: Cap1 700, weekly period and DVIG 5 give 500.
                If .Item("23").Capturado Then
                    If Not .Item("23").Cap1 = 0 Then
                        .Item("23").Total = .Item("23").Cap1 / dNUMDIAS * .Item("DVIG").Total
                    End If
                Else
                    ' Otherwise the amount comes from the worker's row in the extra data table,
                    ' and a null vales_despensa value counts as zero. If no row exists, Total
                    ' keeps its prior value.
                    A = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR2.Clave.Trim.Replace("'", "''") & "'")
                    If A.Length > 0 Then
                        dVALE_DES = IIf(Not IsDBNull(A(0).Item("vales_despensa")), A(0).Item("vales_despensa"), 0)
                        dVALE_DES /= dNUMDIAS
                        .Item("23").Total = dVALE_DES * .Item("DVIG").Total
                    End If
                End If

                ' The whole amount is taxable and is added to PGR1.
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            Catch ex As Exception
                MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
            End Try
        End With
    End Function 'p_23_OTRAS_PERCEPCIONES_F_


#End Region

#End Region

End Class
