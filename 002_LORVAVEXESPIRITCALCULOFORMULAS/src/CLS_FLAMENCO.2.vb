' Computes payroll concept amounts for one worker in one period by reading and writing entries of
' a shared concept collection keyed by code. Each function turns the captured values Cap1, Cap2
' and Cap3 of its concept (or a formula) into Total, splits Total into Exento and Gravado, and
' usually adds Total or its taxable part into the running totals PGR1, PGR2, PGR3 or PERC. The
' premium formulas read the totals of 01, 02P, 05, 20, DVIG, DIAS and DPXP, so they must run after
' those entries are filled in the same collection. Any exception is shown in a message box and
' swallowed, which leaves the collection partly updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Total takes the first non-zero of Cap1, Cap2 and Cap3. For example, Cap1 = 0, Cap2 = 150 and
    ''' Cap3 = 200 gives 150. If all three are zero, Total keeps whatever it already held. The whole
    ''' amount is taxable. The function has no Return, so it yields Nothing whether or not it fails.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                Else
                    If .Item("23").Cap2 <> 0 Then
                        .Item("23").Total = .Item("23").Cap2
                    Else
                        If .Item("23").Cap3 <> 0 Then
                            .Item("23").Total = .Item("23").Cap3
                        End If
                    End If
                End If
                ' Adds to PGR1 rather than setting it, so calling this twice on the same
                ' collection counts the concept twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            Catch ex As Exception
                ' The error is only displayed. Later functions still run against whatever values
                ' were written before the failure.
                MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Same first-non-zero rule as concept 23, applied to concept 24, and the result is accumulated
    ''' into PGR1 as fully taxable.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                Else
                    If .Item("24").Cap2 <> 0 Then
                        .Item("24").Total = .Item("24").Cap2
                    Else
                        If .Item("24").Cap3 <> 0 Then
                            .Item("24").Total = .Item("24").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("24").Total

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            Catch ex As Exception
                MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " + ex.Message)
            End Try
        End With
    End Function


    ''' <summary>
    ''' Concept 24A follows the same Cap1/Cap2/Cap3 fallback and is added whole to PGR1 with no
    ''' exempt part.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                Else
                    If .Item("24A").Cap2 <> 0 Then
                        .Item("24A").Total = .Item("24A").Cap2
                    Else
                        If .Item("24A").Cap3 <> 0 Then
                            .Item("24A").Total = .Item("24A").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("24A").Total

                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            Catch ex As Exception
                MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Concept 27 uses the same fallback. When every capture is zero, a Total left from earlier
    ''' still reaches PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                Else
                    If .Item("27").Cap2 <> 0 Then
                        .Item("27").Total = .Item("27").Cap2
                    Else
                        If .Item("27").Cap3 <> 0 Then
                            .Item("27").Total = .Item("27").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            Catch ex As Exception
                MessageBox.Show("p_27_AYUDA_RENTA_() : " + ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Total is set from Cap1 only when the concept is flagged as captured, even if Cap1 is zero.
    ''' Otherwise the existing Total stays. The whole amount is exempt and is not added to any
    ''' running total.
    ''' </summary>
    Public Function p_28I_Concepto28I_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try
                If .Item("28I").Capturado Then
                    .Item("28I").Total = .Item("28I").Cap1
                Else

                End If


                .Item("28I").Exento = .Item("28I").Total
                .Item("28I").Gravado = 0

            Catch ex As Exception
                MessageBox.Show("p_28I_Concepto28I_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Concept 29 uses the same fallback, is added to PGR1 and is entirely taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                Else
                    If .Item("29").Cap2 <> 0 Then
                        .Item("29").Total = .Item("29").Cap2
                    Else
                        If .Item("29").Cap3 <> 0 Then
                            .Item("29").Total = .Item("29").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            Catch ex As Exception
                MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
            End Try
        End With
    End Function


    ''' <summary>
    ''' When captured, a non-zero Cap1 is read as days and multiplied by the daily salary, a
    ''' non-zero Cap2 is used as an amount, and otherwise Total is zero. When not captured, Cap1
    ''' times the daily salary is used, which is zero if Cap1 is zero. The exempt part is capped by
    ''' what remains of a yearly limit: the zone minimum wage times 30, less the EX30 amount already
    ''' accumulated for the year in mANUALES.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object


        With mCONCEPTOS
            Try
                If .Item("30").Capturado Then

                    If mCONCEPTOS("30").Cap1 <> 0 Then
                        .Item("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = mCONCEPTOS("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    End If

                Else : .Item("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                'VARIABLES
                Dim mEXENCION_Anual As Double
                ' Worked example: a minimum wage of 100 gives a yearly limit of 3000. With 1000
                ' already accumulated, 2000 remains.
                mEXENCION_Anual = gPARAMS02.SalarioMinimoZona * 30


                ' The comparison is made on the string forms of both numbers, so values whose text
                ' matches leave exactly zero remaining instead of a subtraction result.
                If CStr(mEXENCION_Anual) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                    mEXENCION_Anual = 0
                Else
                    mEXENCION_Anual = mEXENCION_Anual - mANUALES("EX30").AcumuladoAnual
                End If

                ' A used-up or negative remainder becomes 0.01, not zero. A positive Total then
                ' always gets 0.01 exempt. For example, Total 500 with nothing left gives Exento
                ' 0.01 and Gravado 499.99.
                mEXENCION_Anual = IIf(mEXENCION_Anual <= 0, 0.01, mEXENCION_Anual)
                ' Above the remaining limit, only the limit is exempt and the excess goes to PGR2.
                ' For example, Total 2500 with 2000 remaining gives EX30 = 2000, Exento 2000,
                ' Gravado 500, and PGR2 increases by 500.
                If mCONCEPTOS("30").Total > mEXENCION_Anual Then
                    mCONCEPTOS("EX30").Total = mEXENCION_Anual
                    .Item("PGR2").Total = .Item("PGR2").Total + (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                    mCONCEPTOS("30").Exento = mEXENCION_Anual
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                Else
                    ' At or under the limit, the whole Total is exempt, EX30 mirrors it, and PGR2
                    ' increases by zero.
                    mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                    mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)

            End Try

        End With

    End Function

    ''' <summary>
    ''' Captured values pick the first non-zero of Cap1, Cap2 and Cap3, or zero. When the concept is
    ''' not captured, Total is left as it was. The exempt limit is 15 times the minimum wage for
    ''' this worker and period. Unlike concept 30, this limit is not reduced by any yearly
    ''' accumulation.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        With mCONCEPTOS
            Try

                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    Else
                        If .Item("31").Cap2 <> 0 Then
                            .Item("31").Total = .Item("31").Cap2
                        Else
                            If .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If
                    End If
                Else
                End If
                'VARIABLES
                Dim mEXENCION_Anual As Double

                ' Example: a minimum wage of 100 gives an exempt limit of 1500 for this call.
                mEXENCION_Anual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15




                ' Total 2000 against a limit of 1500 gives EX31 = 1500, Gravado 500, and PGR3
                ' increases by 500. Totals at or below the limit are fully exempt and add nothing
                ' to PGR3.
                If .Item("31").Total > mEXENCION_Anual Then
                    .Item("EX31").Total = mEXENCION_Anual
                    .Item("PGR3").Total = .Item("PGR3").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mEXENCION_Anual
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total = .Item("PGR3").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If

            Catch ex As Exception
                MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
            End Try


        End With
    End Function

    ''' <summary>
    ''' Concept 31A follows the generic fallback, is added whole to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                Else
                    If .Item("31A").Cap2 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap2
                    Else
                        If .Item("31A").Cap3 <> 0 Then
                            .Item("31A").Total = .Item("31A").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            Catch ex As Exception
                MessageBox.Show("p_31A_COMPENSACION_PTU_() : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Concept 31B follows the same pattern as 31A. A Total from before the call survives when all
    ''' captures are zero.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                Else
                    If .Item("31B").Cap2 <> 0 Then
                        .Item("31B").Total = .Item("31B").Cap2
                    Else
                        If .Item("31B").Cap3 <> 0 Then
                            .Item("31B").Total = .Item("31B").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31B").Total

                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            Catch ex As Exception
                MessageBox.Show("p_31B_GARANTIA_PTU_() : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Total comes from Cap1 only when captured, and is otherwise unchanged. It is fully taxable
    ''' but, unlike the similar PTU concepts, it is not added to PGR1 or any other running total.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try
                If .Item("31C").Capturado Then
                    .Item("31C").Total = .Item("31C").Cap1
                Else

                End If


                .Item("31C").Exento = 0
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento

            Catch ex As Exception
                MessageBox.Show("p_31C_COMPENSACION_PTU_ : " + ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' When captured, Total is Cap1, else Cap2, else zero. Cap3 is never consulted. The amount goes
    ''' to PGR2, not PGR1, and is entirely taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try
                If mCONCEPTOS("32B").Capturado Then

                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        .Item("32B").Total = mCONCEPTOS("32B").Cap1
                    Else
                        If mCONCEPTOS("32B").Cap2 <> 0 Then
                            .Item("32B").Total = mCONCEPTOS("32B").Cap2
                        Else
                            .Item("32B").Total = 0
                        End If
                    End If

                Else
                End If

                ' Runs whether or not the concept was captured, so an uncaptured concept adds its
                ' previous Total to PGR2.
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total

                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            Catch ex As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)

            End Try
        End With
    End Function

    ''' <summary>
    ''' A captured concept takes Cap1 as is and skips the formula entirely. Otherwise the premium
    ''' depends on the worker type. Each type code matches at most one of the groups below, and a
    ''' type in no group leaves Total unchanged.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        With mCONCEPTOS


            Try

                If .Item("40").Capturado Then
                    .Item("40").Total = .Item("40").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("40").Total
                    .Item("PERC").Total = .Item("PERC").Total + .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                Else
                    Dim curSalMin As Double
                    curSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                    ' For these types the premium is always paid, with no absence check. It is the
                    ' sum of the 01, 02P, 05 and 20 totals times the punctuality rate. For
                    ' example, a sum of 1000 at a rate of 0.1 gives 100.
                    If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim = "CDA" _
                     Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim = "CG" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                        .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                    ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                        ' These types get the same formula only with fewer than two absences
                        ' counted between the period's cut-off dates. With two or more, Total
                        ' keeps its prior value.
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                            .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                        End If

                    End If

                    ' SA and SB get a fixed amount per day instead of a salary percentage, and
                    ' only with zero absences. The day count is DVIG + DIAS + DPXP. For example, 5
                    ' + 2 + 0 = 7 days gives 70 at the higher rate or 49 at the lower one.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                            ' Wrapping both the list and the position code in commas makes only
                            ' whole codes match, so a code that is a substring of a listed one
                            ' does not qualify. InStr's non-zero position is treated as True.
                            If InStr(",0605,0626,0632,0647,0648,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Item("40").Total = 10 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPXP").Total)
                            Else
                                .Item("40").Total = 7 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPXP").Total)
                            End If
                        End If
                    End If


                    ' Whatever Total holds here, including a value left over when no branch
                    ' assigned it, is added to both PGR1 and PERC.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("40").Total
                    .Item("PERC").Total = .Item("PERC").Total + .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Capture precedence differs from concept 40. The captured flag or a non-zero Cap1 forces
    ''' Cap1, even a zero one. Otherwise Cap2 is used, then Cap3, and the formula runs only when all
    ''' three are zero. Every path adds Total to PGR1 and PERC and marks it fully taxable.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        With mCONCEPTOS
            Try

                If .Item("41").Cap1 <> 0 Or .Item("41").Capturado Then
                    .Item("41").Total = .Item("41").Cap1
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("41").Total
                    .Item("PERC").Total = .Item("PERC").Total + .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                Else
                    If .Item("41").Cap2 <> 0 Then
                        .Item("41").Total = .Item("41").Cap2
                        .Item("PGR1").Total = .Item("PGR1").Total + .Item("41").Total
                        .Item("PERC").Total = .Item("PERC").Total + .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    Else
                        If .Item("41").Cap3 <> 0 Then
                            .Item("41").Total = .Item("41").Cap3
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("41").Total
                            .Item("PERC").Total = .Item("PERC").Total + .Item("41").Total
                            .Item("41").Exento = 0
                            .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                        Else


                            Dim curSalMin As Double
                            curSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                            ' The same type groups and absence rules as the punctuality premium
                            ' apply, but with the attendance rate.
                            If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" _
                           Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim = "CDA" _
                            Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim = "CG" _
                           Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" _
                            Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" _
                            Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                                If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                                    .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                                End If

                            End If

                            ' SA and SB apply a separate attendance rate to the same salary sum,
                            ' and only with zero absences. This differs from concept 40, where
                            ' these types get per-day amounts.
                            If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                                If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                                    .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaSp
                                End If
                            End If


                            ' As in concept 40, this adds the current Total to PGR1 and PERC even
                            ' when no formula branch changed it.
                            .Item("PGR1").Total = .Item("PGR1").Total + .Item("41").Total
                            .Item("PERC").Total = .Item("PERC").Total + .Item("41").Total
                            .Item("41").Exento = 0
                            .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                        End If
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " + ex.Message)
            End Try
        End With
    End Function
End Class
