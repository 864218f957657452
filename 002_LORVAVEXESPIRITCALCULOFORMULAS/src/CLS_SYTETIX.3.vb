' Calculates individual payroll perception concepts for one worker and one period, mostly for
' settlement and bonus payments. Each method looks up its concept in mCONCEPTOS by key. If the
' concept is marked Capturado, the method takes its Total from the captured values Cap1 to Cap3;
' otherwise it derives Total from worker, period, settlement or gPARAMS02 data. It then splits
' Total into Exento and Gravado. Several methods add their taxable part into the shared PGR1 or
' PGR2 totals with +=, so each should run once per calculation, or those sums grow. Every method
' catches its own exception and shows it in a message box, so a failure leaves the concept partly
' updated and the caller carries on.
Option Explicit On

Imports System.Windows.Forms

Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO

#Region "Estimados"

    ''' <summary>
    ''' Concept 22A. Worked days are DVIG + DICG + DPEND minus the absence days DAUS + DIPE + DIASS.
    ''' Outside the captured case, only a worker with CategoriaFactor "S" and a listed ClavePuesto
    ''' gets the 350 amount, spread per period day. For example, with a 15-day period and 12 worked
    ''' days, Total is 350 / 15 * 12 = 280. Any other worker keeps whatever Total the concept
    ''' already held.
    ''' </summary>
    Public Overridable Function p_22A_PremioProduccion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With .Item("22A")
                        Dim Doperativos As Double = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total + mCONCEPTOS("DIASS").Total
                        Dim DTrabajados As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total + mCONCEPTOS("DPEND").Total - Doperativos

                        If .Capturado = True Then
                            .Total = .Cap1
                        Else
                            ' Commas wrap both the list and the trimmed key, so only a whole code
                            ' matches. "0204" would not match inside "0204A".
                            If mTRABAJADOR.CategoriaFactor = "S" And InStr(",0319F,0204A,0204D,0202,0204C,1103,1104,0319B,0319C,0204B,0204B,", "," + mTRABAJADOR.ClavePuesto.Trim + ",") > 0 Then
                                .Total = (350 / mPERIODO.Dias) * DTrabajados
                            End If
                        End If

                        ' This premium gets no exemption, so its whole Total is taxable.
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_22A_PremioProduccion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 24 pays 24 per worked day. Worked days are DVIG minus the sum of seven absence,
    ''' leave and rest concepts. For example, DVIG 15 and 3 non-worked days give 12 days and a Total
    ''' of 288. Only categories "S" and "C" qualify, and never in the period whose Clave is "3".
    ''' </summary>
    Public Overridable Function p_24_PremioProduccion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' 13/ENE/07
            ' Se anexa condición que diferencia a los trabajadores "C" & "S"
            ' del resto de los trabajadores.
            With mTRABAJADOR
                With mCONCEPTOS
                    With .Item("24")
                        Dim Dnotrab As Double = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIAST").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIASS").Total + mCONCEPTOS("DDESC").Total + mCONCEPTOS("DIPE").Total
                        Dim Dtrab As Double = mCONCEPTOS("DVIG").Total - Dnotrab
                        ' A period with more non-worked days than valid days would otherwise give
                        ' a negative premium. Here it is clamped to zero.
                        Dtrab = IIf(Dtrab < 0, 0, Dtrab)

                        If .Capturado = True Then
                            ' cap1
                            .Total = .Cap1
                        Else
                            If mTRABAJADOR.CategoriaFactor = "S" Or mTRABAJADOR.CategoriaFactor = "C" Then
                                ' condicion confidencial
                                If mPERIODO.Clave.Trim <> "3" Then
                                    .Total = 24 * Dtrab
                                End If
                                ' end if condicion confidencial
                            End If
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_PremioProduccion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 27 is only ever captured. The first non-zero value among Cap1, Cap2 and Cap3, in
    ''' that order, becomes Total, and all zeros give 0. When the concept is not captured, Total
    ''' stays as it came in. Either way the result is fully taxable.
    ''' </summary>
    Public Function p_27_Intereses(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With .Item("27")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_Intereses : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 29 follows the same captured-only rule as concept 27: the first non-zero of Cap1,
    ''' Cap2 and Cap3 wins, and the result is fully taxable.
    ''' </summary>
    Public Function p_29_OtrasPercep(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With .Item("29")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OtrasPercep : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aguinaldo, concept 30. Cap1 is a number of days, multiplied by SueldoDiario, and this
    ''' happens whether or not the concept is captured. When captured with Cap1 zero, Cap2 is taken
    ''' as a ready amount. The exempt part is then capped and recorded in EX30, and the taxable
    ''' excess is added to PGR2.
    ''' </summary>
    Public Function p_30_Aguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Tope As Double
        Try
            With mCONCEPTOS

                With .Item("30")
                    ' 20/feb/09
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    Else
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    ' fin 20/feb/09
                End With
                ' The yearly exemption ceiling is 30 daily UMA or 30 daily minimum wages, chosen
                ' by the concept's Exento_UMA flag.
                Tope = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ' Exemption already used this year, accumulated in EX30, is subtracted so that the
                ' yearly total never exceeds the 30-day ceiling. For example, a UMA of 100 gives
                ' 3000; with 1000 already exempt, 2000 is left, and an aguinaldo of 5000 splits
                ' into 2000 exempt and 3000 taxable.
                Tope -= mANUALES("EX30").AcumuladoAnual
                ' Once earlier payments have used up the ceiling, the remaining exemption is zero
                ' rather than negative.
                Tope = IIf(Tope < 0, 0, Tope)

                If .Item("30").Total > Tope Then
                    .Item("EX30").Total = Tope
                    ' Only the amount above the remaining exemption goes into PGR2.
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = Tope
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    ' In this branch EX30 equals the whole Total, so the amount added to PGR2 is
                    ' zero.
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional aguinaldo for a settlement. When captured, Cap1 or Cap2 is taken as an amount,
    ''' not as days. Otherwise, the days from the later of January 1 of the FechaBaja year or
    ''' FechaIngreso, through FechaBaja, are reduced by absences and scaled by PrestacionAguinaldo /
    ''' 365. Cap1 keeps the resulting days and Total the money. Unlike p_30_Aguinaldo, nothing is
    ''' added to PGR2 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS

                With .Item("30")
                    ' 15/ene/07
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Starts on January 1 of the year of FechaBaja. The day and month are
                        ' both 01, so the string reads the same under day-first or month-first
                        ' cultures.
                        Dim mFECHA As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                        ' A worker hired during the exit year accrues only from the hiring date.
                        If mFINIQUITO.FechaIngreso >= mFECHA Then
                            mFECHA = mFINIQUITO.FechaIngreso
                        End If

                        ' A missing absence table leaves RECORD at 0, so no days are deducted.
                        Dim mTABLA As DataTable = mTRABAJADOR.GetAusentismos()
                        Dim ROWS() As DataRow
                        Dim FILTER As String
                        Dim RECORD As Integer
                        If Not (mTABLA Is Nothing) Then
                            ' DataTable.Select reads #...# date literals in invariant month-first
                            ' form, so the dates are formatted MM/dd/yyyy regardless of the
                            ' machine culture. Only absence types F, P, X and S inside the accrual
                            ' range count.
                            FILTER = "(fecha_ausentismo>=#" & Format(mFECHA, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            ROWS = mTABLA.Select(FILTER)
                            ' Each matching row deducts one day, so the count assumes one row per
                            ' absent day.
                            RECORD = ROWS.Length
                        End If

                        ' The + 1 makes both ends inclusive: January 1 to January 1 counts as one
                        ' day.
                        Dim Dias As Integer = CInt(DateDiff(DateInterval.Day, mFECHA, mFINIQUITO.FechaBaja) + 1)
                        ' menos Faltas en el periodo
                        Dias -= RECORD
                        ' For example, PrestacionAguinaldo 15 and 73 net days give 15 / 365 * 73 =
                        ' 3 days. With a SueldoDiario of 200, Total is 600.
                        Dim Coeficiente As Double = (mTRABAJADOR.PrestacionAguinaldo / 365)
                        Dim Cantidad As Integer = Dias
                        Dim Total As Double = Coeficiente * Cantidad * mTRABAJADOR.SueldoDiario
                        .Cap1 = (Coeficiente * Cantidad)
                        .Total = Total

                    End If
                    ' fin 15/ene/07
                End With

                ' The exemption ceiling and the subtraction of year-to-date EX30 work as in
                ' p_30_Aguinaldo.
                Dim Tope As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                Tope -= mANUALES("EX30").AcumuladoAnual
                Tope = IIf(Tope < 0, 0, Tope)

                ' Tope is never negative after the clamp. The three branches therefore cover every
                ' case: partial exemption, full exemption, or none when the ceiling is used up.
                If .Item("30").Total > Tope And Tope > 0 Then
                    .Item("EX30").Total = Tope
                    .Item("30").Exento = Tope
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= Tope And Tope > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf Tope = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PTU, concept 31. When captured, Total is the first non-zero of Cap1 to Cap3. Up to 15 daily
    ''' UMA or minimum wages are exempt, with no reduction for earlier payments in the year. The
    ''' taxable excess is added to PGR2. For example, a UMA of 100 gives 1500, so a PTU of 4000
    ''' splits into 1500 exempt and 2500 taxable.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Num As String
        Dim mCANTIDAD As Double
        Try
            ' Num records the last step reached, and the error message reports it so a failure can
            ' be located.
            Num = "1"
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Num = "2"
                        If .Item("31").Capturado = True Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If

                        Num = "3"
                        mCANTIDAD = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        Num = "4"
                        If .Item("31").Total > mCANTIDAD Then
                            .Item("EX31").Total = mCANTIDAD
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            Num = "5"
                            .Item("31").Exento = mCANTIDAD
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                            Num = "6"
                        Else
                            ' When the whole amount is exempt, the PGR2 addition on the next line
                            ' is zero.
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            Num = "7"
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                            Num = "8"
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() " & Num & " : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 31A. When captured, Cap3 is used as an amount if non-zero; otherwise Total is Cap1 *
    ''' Cap2. For example, 10 and 50 give 500. The whole Total is taxable and is added to PGR2
    ''' whether or not it was captured.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 31B ignores Capturado: the first non-zero of Cap1 to Cap3 becomes Total, and all
    ''' zeros leave the previous Total in place. Unlike the other PTU concepts, its amount is added
    ''' to PGR1, and it is fully taxable.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Indemnity, concept 32. When captured, Cap1 is days times SueldoDiario, and Cap2 or Cap3 is a
    ''' ready amount. Otherwise the first non-zero settlement field decides, in order: an amount,
    ''' months, indemnity days, then seniority days. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                With .Item("32")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' 29/feb/08 agregando condiciones
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' With an amount given directly, Cap1 becomes that amount divided by
                            ' the concept's own Cap3, which is read as it came in.
                            .Cap1 = (mFINIQUITO.AntiguedadMonto / .Cap3)
                            .Total = mFINIQUITO.AntiguedadMonto

                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months count as 30 days each. For example, 3 months at a
                            ' SueldoDiario of 200 give 90 days and 18000.
                            .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                            .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)
                        End If
                        ' fin 29/feb/08
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32A. When not captured, Cap1 is AntiguedadDias / 365 times Antiguedad * 365, and
    ''' Total is that figure times SueldoDiario. For example, AntiguedadDias 20 and Antiguedad 5
    ''' give 20 / 365 * 1825 = 100, so at 200 per day Total is 20000. Exento and Gravado are not
    ''' set.
    ''' </summary>
    Public Function p_32A_Gratificacion20(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                With .Item("32A")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' 29/feb/08 agregando condiciones

                        mCONCEPTOS("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                        mCONCEPTOS("32A").Total = (mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365)) * (mTRABAJADOR.Antiguedad * 365)

                        ' fin 29/feb/08
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_Gratificacion20 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is computed only when captured: Cap1 is days times SueldoDiario, and Cap2 or
    ''' Cap3 is an amount. Otherwise Total is left unchanged, and no exempt or taxable split is
    ''' made.
    ''' </summary>
    Public Function p_32B_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                With .Item("32B")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GratificacionRetiro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority premium, concept 33. The daily base is SueldoDiario, capped at twice the daily UMA
    ''' when AplicaUma is "SI", or twice the minimum wage otherwise. This cap applies both to
    ''' captured days in Cap1 and to the settlement calculation.
    ''' </summary>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Dim aplicaUMA As Double
        Try
            With mCONCEPTOS
                With .Item("33")
                    aplicaUMA = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            If mTRABAJADOR.SueldoDiario > aplicaUMA * 2 Then
                                .Total = .Cap1 * (aplicaUMA * 2)
                            Else
                                .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            End If

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' For example, a UMA of 100 sets the cap at 200. With a SueldoDiario of
                        ' 300, PrimaAntiguedad 12 and Antiguedad 5, Total is 200 * 12 * 5 = 12000.
                        If mTRABAJADOR.SueldoDiario > aplicaUMA * 2 Then
                            .Cap1 = mFINIQUITO.PrimaAntiguedad ' aplica para ptu
                            .Total = ((aplicaUMA * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                        Else
                            .Cap1 = mFINIQUITO.PrimaAntiguedad ' aplica para ptu
                            .Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A second calculation for concept 32B. Here captured Cap1 or Cap2 is taken as an amount, not
    ''' as days, and the whole Total, captured or not, is added to PGR2 and treated as fully
    ''' taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                .Item("32B").Exento = 0
                .Item("32B").Gravado = .Item("32B").Total - .Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality premium, concept 40. Base is the sum of concepts 01, 05, 20 and 06B, less
    ''' SueldoDiario times the non-worked days. When not captured, the premium applies only if all
    ''' of these hold: the worker is not in Trab_p_punt, SUNE is positive, the payroll type is not
    ''' "4" or "5", SueldoDiario is above the minimum wage, and the category is "C". Otherwise Total
    ''' stays as it was.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim Dnotrab As Double = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total + mCONCEPTOS("DIAST").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIASS").Total
                        Dim MontoDesc As Double = mTRABAJADOR.SueldoDiario * Dnotrab
                        Dim Base As Double = (mCONCEPTOS("01").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total + mCONCEPTOS("06B").Total)
                        Dim aplicaUMA As Double

                        Base -= MontoDesc

                        If mCONCEPTOS("40").Capturado = True Then
                            mCONCEPTOS("40").Total = mCONCEPTOS("40").Cap1
                        Else

                            ' A worker on this comma-delimited list leaves the method before
                            ' Exento and Gravado are set, so both keep their earlier values. A
                            ' code matches only if the list also wraps its first and last entries
                            ' in commas.
                            If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then
                                Exit Function
                            End If

                            If mCONCEPTOS("SUNE").Total > 0 Then
                                If mTRABAJADOR.ClaveTipoNomina.Trim <> "4" And mTRABAJADOR.ClaveTipoNomina.Trim <> "5" Then
                                    If mTRABAJADOR.SueldoDiario > gPARAMS02.SalarioMinimoDf Then
                                        aplicaUMA = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        If mTRABAJADOR.CategoriaFactor = "C" Then
                                            ' A fixed amount takes priority over the percentage.
                                            ' For example, with no fixed amount, a Base of 3000
                                            ' and PremioPuntualidadCp of 0.1 give 300.
                                            If gPARAMS02.PremioPuntualidadCc <> 0 Then
                                                mCONCEPTOS("40").Total = gPARAMS02.PremioPuntualidadCc
                                            ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                                mCONCEPTOS("40").Total = Base * gPARAMS02.PremioPuntualidadCp
                                            End If
                                        End If

                                    End If
                                End If
                            End If
                        End If
                        mCONCEPTOS("40").Exento = 0
                        mCONCEPTOS("40").Gravado = mCONCEPTOS("40").Total - mCONCEPTOS("40").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
