' Computes payroll concept amounts for one worker in one period, each function handling one
' concept code inside the shared concepts collection. A function takes the concept's amount from
' its captured fields (Capturado, Cap1, Cap2, Cap3) or from a rule, writes Total, splits it into
' Exento and Gravado, and usually adds it to an accumulator concept such as PGR1, PGR2, PERC or
' EXEN. Several rules read totals of other concepts (DVIG, DPEND, DVAC, DPXP, DINCAP, 01, 02P, 05,
' 14, 20), so those must be filled before these functions run. Global parameters come from
' gPARAMS02. Any exception is shown in a message box and swallowed, which leaves whatever totals
' were already written.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.Minetra
Imports LORVAVEX.Minetra.DOMINIO


Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Captured input takes priority: Cap1 acts as a rate per day, while Cap2 or Cap3 is used as a
    ''' fixed amount. Without capture, a per-day rate is chosen from the worker's position key. The
    ''' result is added to PGR1 and is fully taxed.
    ''' </summary>
    Function p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '21-07-2018 CAPTURA MANUAL
        'AGREGADO 23-FEB-2018
        '23-PERCEPCIONES ADICIONALES
        '10-Jul-2017
        Dim lCon0023 As Double = 0
        '10-Jul-2017
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("23").Capturado = True Then
                        If .Item("23").Cap1 <> 0 Then
                            ' Cap1 is multiplied by the DVIG plus DPEND days; for example, Cap1 10
                            ' with 6 and 1 days gives 70.
                            .Item("23").Total = .Item("23").Cap1 * (.Item("DVIG").Total + .Item("DPEND").Total)
                        ElseIf .Item("23").Cap2 <> 0 Then
                            .Item("23").Total = .Item("23").Cap2
                        ElseIf .Item("23").Cap3 <> 0 Then
                            .Item("23").Total = .Item("23").Cap3
                        Else
                            .Item("23").Total = 0
                        End If
                    Else
                        ' Or evaluates both comparisons, and Trim makes keys with padding match. A
                        ' position not listed leaves the rate at 0, so Total becomes 0.
                        If mTRABAJADOR.ClavePuesto.Trim = "0601" Or mTRABAJADOR.ClavePuesto.Trim = "0606" Then
                            lCon0023 = 37.37
                        ElseIf mTRABAJADOR.ClavePuesto.Trim = "0608A" Then
                            lCon0023 = 13.26
                        ElseIf mTRABAJADOR.ClavePuesto.Trim = "0638" Then
                            lCon0023 = 16.66
                        End If
                        ' Example: position 0601 with DVIG 6 and DPEND 1 gives 7 * 37.37 = 261.59.
                        .Item("23").Total = (.Item("DVIG").Total + .Item("DPEND").Total) * lCon0023
                    End If

                    ' PGR1 is a running sum, so calling this function twice in one calculation
                    ' adds the amount twice.
                    .Item("PGR1").Total += .Item("23").Total
                    .Item("23").Exento = 0
                    .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function
    '24-LIDER DE SERVICIO
    Function p_24_LIDER_DE_SERVICIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total is the first nonzero of Cap1, Cap2 and Cap3, whether or not Capturado is set. If
        ' all three are zero, Total keeps the value it had before the call and that value is still
        ' added to PGR1. The whole amount is taxed.
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                .Item("PGR1").Total += .Item("24").Total

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same pattern as concept 24, applied to 24A: the first nonzero captured value,
    ''' otherwise the prior Total, is added to PGR1 with nothing exempt.
    ''' </summary>
    Function p_24A_LIDER_DE_CALIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If

                .Item("PGR1").Total += .Item("24A").Total

                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

    '27 AYUDA RENTA
    Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same first-nonzero capture pattern as concept 24. All three zero leave the
        ' prior Total in place, and that Total goes to PGR1 fully taxed.
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If

                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap1 is read, and only when Capturado is set; otherwise Total stays as it was. The
    ''' amount is split as fully taxed and is added to no accumulator here.
    ''' </summary>
    Function p_28_Remuneracion_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_Remuneracion_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-nonzero capture pattern as concept 24. The resulting Total is added to
    ''' PGR1 and none of it is exempt.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 counts days paid at SueldoDiario, both when captured and when not; a captured Cap2 is a
    ''' fixed amount. Unlike the PGR1 concepts, only the part above the exemption goes to PGR2, and
    ''' the exempt part is stored in EX30. The exemption is SalarioMinimoZona times 30, minus what
    ''' EX30 has already accumulated this year in mANUALES.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    ' Example: Cap1 15 with SueldoDiario 200 gives 3000.
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            'Exento
            Dim lExento As Double = gPARAMS02.SalarioMinimoZona * 30
            ' The two values are compared as text, so they count as equal whenever their string
            ' forms match. In that case the remaining exemption is set to zero.
            If CStr(lExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                lExento = 0
            Else
                lExento -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' A remaining exemption of zero or less becomes 0.01, so once the yearly limit is used
            ' up, 0.01 is still exempted. Example: a limit of 3000 with 1000 accumulated leaves
            ' 2000.
            lExento = IIf(lExento <= 0, 0.01, lExento)
            ' Continuing the example, a Total of 5000 gives EX30 2000, PGR2 += 3000 and Gravado
            ' 3000. A Total of 1500 is fully exempt and adds 0 to PGR2.
            If mCONCEPTOS.Item("30").Total > lExento Then
                mCONCEPTOS.Item("EX30").Total = lExento
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                mCONCEPTOS.Item("30").Exento = lExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Total is the first nonzero of Cap1 to Cap3; if all are zero, the prior Total stays. The
    ''' exempt limit is 15 times the value from GetSalarioMinimo_. Only the excess above it goes to
    ''' PGR2, and the exempt part goes to EX31.
    ''' </summary>
    Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31").Cap1 <> 0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then
                    .Item("31").Total = .Item("31").Cap3
                End If
            End With
            'EXENTO
            Dim lExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
            With mCONCEPTOS
                ' Example: a minimum of 100 gives a limit of 1500. A Total of 2000 gives EX31
                ' 1500, Gravado 500 and PGR2 += 500. A Total of 1200 is fully exempt and adds 0 to
                ' PGR2.
                If .Item("31").Total > lExento Then
                    .Item("EX31").Total = lExento
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total

                    .Item("31").Exento = lExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try
    End Function
    '31A COMPENSACION PTU
    Function p_31A_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the first-nonzero capture pattern, with the prior Total kept when all are zero. The
        ' amount is added to PGR1 and fully taxed.
        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If

                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    '31B GARANTIA PTU
    Function p_31B_GARANTIA_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same handling as 31A, applied to concept 31B: first nonzero captured value, fully taxed,
        ' added to PGR1.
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

    '31C COMPENSACION PTU
    Function p_31C_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When Capturado is set, Cap1 is copied to Total even if it is zero; otherwise the prior
        ' Total is used. Either way the Total is added to PGR1 as fully taxed.
        Try
            With mCONCEPTOS
                If .Item("31C").Capturado Then
                    .Item("31C").Total = .Item("31C").Cap1
                End If
                .Item("PGR1").Total += .Item("31C").Total
                .Item("31C").Exento = 0
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 or Cap2 sets Total, and both being zero sets 0. Without capture, the
    ''' prior Total is kept. The amount goes to PGR2 rather than PGR1 and is fully taxed.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                ' The With block refers to mCONCEPTOS, so this is the same collection the lines
                ' around it name explicitly.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Any absence or incapacity zeroes the premium. Otherwise the amount is either a fixed
    ''' parameter prorated by days or a percentage of the base concepts, with the parameter set
    ''' chosen by worker type. The result is added to both PGR1 and PERC and is fully taxed.
    ''' </summary>
    Function p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' The innermost With is mPERIODO, so .FechaCorteInicial, .FechaCorteFinal and
                    ' .Dias below are period members.
                    With mPERIODO
                        'REGLAS
                        ' - Agregar faltas justificadas con goce y captura manual ----------

                        Dim lRetardo As Double = fnGetFaltasPremioPuntualidadAsistencia40(mTRABAJADOR.Clave, .FechaCorteInicial, .FechaCorteFinal)
                        ' Incapacity days from DINCAP are added to the counted absences, so a
                        ' worker with any incapacity also loses the premium.
                        lRetardo += mCONCEPTOS.Item("DINCAP").Total

                        If mCONCEPTOS.Item("40").Capturado Then
                            mCONCEPTOS.Item("40").Total = mCONCEPTOS.Item("40").Cap1
                        Else
                            ' One full day or more of absences plus incapacity sets the premium to
                            ' 0; a fraction below 1 still pays it.
                            If lRetardo < 1 Then

                                Dim lBaseCalculo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                ' Types SA and SB use the S parameters; every other type uses the
                                ' C parameters. A fixed amount (Sc or Cc) is tried first, then a
                                ' percentage (Sp or Cp). If both are zero, Total keeps its prior
                                ' value.
                                Dim lTPcte As Boolean = (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB")

                                If lTPcte Then
                                    If gPARAMS02.PremioPuntualidadSc <> 0 Then
                                        mCONCEPTOS.Item("40").Total = gPARAMS02.PremioPuntualidadSc
                                    ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                                        ' The percentage base is concepts 01 + 02P + 05 + 20; for
                                        ' example, 1400 * 0.1 gives 140.
                                        mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * gPARAMS02.PremioPuntualidadSp
                                    End If
                                Else
                                    If gPARAMS02.PremioPuntualidadCc <> 0 Then
                                        mCONCEPTOS.Item("40").Total = gPARAMS02.PremioPuntualidadCc
                                    ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                        mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                                    End If
                                End If

                                ' Both fixed parameters are checked regardless of worker type, so
                                ' a percentage result is also prorated whenever either fixed
                                ' amount is nonzero. Example: 200 / 7 days * (5 + 1 + 0) = 171.43.
                                If gPARAMS02.PremioPuntualidadSc <> 0 Or gPARAMS02.PremioPuntualidadCc <> 0 Then
                                    mCONCEPTOS.Item("40").Total =
                                        mCONCEPTOS.Item("40").Total / .Dias *
                                            (mCONCEPTOS.Item("DVIG").Total +
                                             mCONCEPTOS.Item("DVAC").Total +
                                             mCONCEPTOS.Item("DPXP").Total)
                                End If

                            Else
                                mCONCEPTOS.Item("40").Total = 0
                            End If
                        End If

                        ' The same amount feeds two accumulators, PGR1 and PERC.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40").Total
                        mCONCEPTOS.Item("PERC").Total += mCONCEPTOS.Item("40").Total

                        mCONCEPTOS.Item("40").Exento = 0
                        mCONCEPTOS.Item("40").Gravado = mCONCEPTOS.Item("40").Total - mCONCEPTOS.Item("40").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function
    '41 PREMIO ASITENCIA
    Function p_41_PREMIO_ASISTENCIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Mirrors the punctuality premium for concept 41, using the PremioAsistencia parameters
        ' but the same absence count and DINCAP rule. Like concept 40, it adds to both PGR1 and
        ' PERC.
        Try
            With mCONCEPTOS
                With mCONCEPTOS
                    With mTRABAJADOR
                        With mPERIODO
                            'REGLAS
                            ' - Agregar faltas justificadas con goce y captura manual ----------

                            Dim lRetardo As Double = fnGetFaltasPremioPuntualidadAsistencia40(mTRABAJADOR.Clave, .FechaCorteInicial, .FechaCorteFinal)

                            ' Incapacity counts as absence here too, so any DINCAP total of 1 or
                            ' more cancels the premium.
                            lRetardo += mCONCEPTOS.Item("DINCAP").Total

                            If mCONCEPTOS.Item("41").Capturado Then
                                mCONCEPTOS.Item("41").Total = mCONCEPTOS.Item("41").Cap1
                            Else
                                If lRetardo < 1 Then

                                    Dim lBaseCalculo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                    Dim lTPcte As Boolean = (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB")

                                    If lTPcte Then
                                        If gPARAMS02.PremioAsistenciaSc <> 0 Then
                                            mCONCEPTOS.Item("41").Total = gPARAMS02.PremioAsistenciaSc
                                        ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                                            mCONCEPTOS.Item("41").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * gPARAMS02.PremioAsistenciaSp
                                        End If
                                    Else
                                        If gPARAMS02.PremioAsistenciaCc <> 0 Then
                                            mCONCEPTOS.Item("41").Total = gPARAMS02.PremioAsistenciaCc
                                        ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                                            mCONCEPTOS.Item("41").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                                        End If
                                    End If

                                    ' As with concept 40, a nonzero Sc or Cc prorates the result
                                    ' by (DVIG + DVAC + DPXP) / period days, whichever worker type
                                    ' produced it.
                                    If gPARAMS02.PremioAsistenciaSc <> 0 Or gPARAMS02.PremioAsistenciaCc <> 0 Then
                                        mCONCEPTOS.Item("41").Total = mCONCEPTOS.Item("41").Total / .Dias * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)
                                    End If

                                Else
                                    mCONCEPTOS.Item("41").Total = 0
                                End If
                            End If

                            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41").Total
                            mCONCEPTOS.Item("PERC").Total += mCONCEPTOS.Item("41").Total

                            mCONCEPTOS.Item("41").Exento = 0
                            mCONCEPTOS.Item("41").Gravado = mCONCEPTOS.Item("41").Total - mCONCEPTOS.Item("41").Exento

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function
    '42 FONDO DE AHORRO
    Function p_42_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured value is taken as is. Otherwise a factor per worker type is applied to the
        ' day wage, capped against a limit derived from GetSalarioMinimo_, with extra amounts for
        ' concepts 05 and 14. The final amount is copied to 42, 54A, 54 and EX42, added to EXEN
        ' and treated as fully exempt.
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim lSalMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' Example: a minimum of 100 gives 100 * 30 * 10 * 0.13 = 3900, halved to
                        ' 1950.
                        Dim lExento30UMA As Double = (lSalMin * 30) * 10 * 0.13 'FACTOR
                        lExento30UMA = lExento30UMA / 2

                        Dim lDias As Integer = mPERIODO.Dias 'Dias en el periodo (semana)
                        ' CInt rounds the day sum to the nearest integer, with halves going to the
                        ' even number.
                        Dim lDias2 As Integer = CInt(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)

                        Dim lTotal As Double
                        Dim lTotal1 As Double = 0
                        Dim lTotal2 As Double = 0
                        Dim lFactor As Double

                        If .Item("42").Capturado Then

                            If .Item("42").Cap1 <> 0 Then
                                .Item("42").Total = .Item("42").Cap1
                            ElseIf .Item("42").Cap2 <> 0 Then
                                .Item("42").Total = .Item("42").Cap2
                            ElseIf .Item("42").Cap3 <> 0 Then
                                .Item("42").Total = .Item("42").Cap3
                            Else
                                .Item("42").Total = 0
                            End If

                            lTotal = .Item("42").Total

                        Else

                            Dim lTPcte As Boolean = (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB")
                            If lTPcte Then
                                lFactor = gPARAMS02.FondoAhorroSp
                            Else
                                lFactor = gPARAMS02.FondoAhorroCp
                            End If

                            ' First estimate: for example, SueldoDiario 200 * 7 days * 0.13 = 182,
                            ' which is compared with the limit.
                            lTotal = mTRABAJADOR.SueldoDiario * lDias * lFactor

                            ' Under the limit, the amount is recomputed as (01 + 02P + 20) *
                            ' factor. Over the limit, it becomes the limit / 15 * the worked days;
                            ' for example, 1950 / 15 * 6 = 780.
                            If lTotal <= lExento30UMA Then
                                lTotal = (.Item("01").Total + .Item("02P").Total +
                                          .Item("20").Total) * lFactor
                            Else
                                lTotal = lExento30UMA / 15 * lDias2
                            End If

                            'FALTAS PARA FONDO
                            If .Item("05").Total >= 0 Then
                                ' The 05 amount is always included here, since any value at or
                                ' above zero passes. If it exceeds the limit, the limit is spread
                                ' per period day and multiplied by the 05 amount expressed in days
                                ' of SueldoDiario.
                                lTotal1 = .Item("05").Total * lFactor

                                If lTotal1 > lExento30UMA Then
                                    lTotal1 = lExento30UMA / lDias * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                                End If

                            End If

                            ' Concept 14 adds its own share at the same factor whenever it is
                            ' nonzero.
                            If .Item("14").Total <> 0 Then
                                lTotal2 = .Item("14").Total * lFactor
                            End If

                            lTotal += lTotal1
                            lTotal += lTotal2

                        End If

                        ' A captured amount also passes through these copies, so 54A, 54 and EX42
                        ' always match 42 after a successful call.
                        .Item("42").Total = lTotal
                        .Item("54A").Total = lTotal
                        .Item("54").Total = lTotal
                        .Item("EX42").Total = lTotal
                        ' EXEN is a running sum, so EX42 is added again on every call.
                        .Item("EXEN").Total += .Item("EX42").Total

                        .Item("42").Exento = lTotal
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    '42A INTERESES FONDO DE AHORRO
    Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Only a captured value sets Total, using the first nonzero of Cap1 to Cap3, or 0 if all
        ' are zero. Without capture, the prior Total stays. The amount feeds no accumulator here.
        Try
            With mCONCEPTOS
                With .Item("42A")
                    If .Capturado Then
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
                    ' Exento and Gravado are both forced to 0, so Total is not split between them.
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

End Class
