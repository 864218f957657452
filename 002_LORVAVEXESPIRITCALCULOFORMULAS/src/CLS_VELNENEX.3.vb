' Adds payroll formulas to CLS_VELNENEX that each take a worker, a period and the concept
' collection for the current run, and write one concept's Total, Exento and Gravado in place. The
' functions return no value, so their results live only in the concept objects. Most formulas take
' the first nonzero captured amount (Cap1, then Cap2, then Cap3) and mark all of it as taxed.
' Aguinaldo and PTU instead split off an exempt part capped by the minimum wage, and the
' savings-fund concepts are fully exempt. Each formula also adds into accumulators shared across
' concepts (PGR1, PGR2, PERC, EXEN, EX44), so calling one twice for the same worker and period
' counts it twice. Concepts read as inputs (01, 02P, 05, 14, 20, DVIG, DVAC, DPXP) must already
' hold their totals.
Imports LORVAVEX.ESPIRIT.Consultas
Imports LORVAVEX.ESPIRIT.CALCULO


Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO

    '  24 LIDER DE SERVICIO
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Capture cascade shared by most concepts here: Cap1 wins over Cap2, and Cap2 over Cap3.
        ' Example: Cap1 0, Cap2 150, Cap3 80 gives Total 150. When all three are 0, Total is not
        ' reset and keeps whatever value it already had.
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                ' PGR1 is a running sum over several concepts, so it is added only once Total is
                ' settled.
                .Item("PGR1").Total += .Item("24").Total
                ' Exento is forced to 0 so that Gravado equals Total and the whole amount is
                ' taxed.
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            ' Any exception, such as a key missing from mCONCEPTOS, is only shown and then
            ' swallowed. Values written before the failure stay in the collection and the run
            ' continues.
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function

    '  24A LIDER DE CALIDAD
    Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same cascade and fully taxed treatment as concept 24, summed into PGR1.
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


    '  27 AYUDA RENTA
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same cascade as concept 24: first nonzero capture, fully taxed, added to PGR1.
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

    '  29 OTRAS PERCEPCIONES
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same pattern again: first nonzero of Cap1 to Cap3, nothing exempt, accumulated in PGR1.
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
    '  30 AGUINALDO
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        'V22 se ajusto para que la retencion se quede en 0.01 pesos y no caiga al 50%
        Dim ValorExento30 As Double
        ' The exempt ceiling used here is annual, so it is reduced by what EX30 has already
        ' accumulated in mANUALES.
        Try

            With mCONCEPTOS
                ' When captured, Cap1 counts days and is multiplied by SueldoDiario, while Cap2 is
                ' taken as an amount; with neither, Total becomes 0. When not captured, Cap1 is
                ' still read as days. Example: Cap1 15 and SueldoDiario 400 give 6000.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' Yearly exemption is 30 times gPARAMS02.SalarioMinimoZona. Example: 100 gives
                ' 3000. An accumulated EX30 of 2000 then leaves 1000 still exempt this period.
                ValorExento30 = gPARAMS02.SalarioMinimoZona * 30
                ' The two Doubles are compared through their text forms, so a fully used ceiling
                ' gives exactly 0 remaining rather than a tiny leftover.
                If CStr(ValorExento30) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                    ValorExento30 = 0
                Else
                    ValorExento30 = ValorExento30 - mANUALES("EX30").AcumuladoAnual
                End If
                ValorExento30 = IIf(ValorExento30 <= 0, 0.01, ValorExento30)

                ' Only the part above the remaining exemption is taxed and added to PGR2. Example:
                ' Total 6000 with 1000 remaining gives EX30 1000, Gravado 5000, and PGR2 rising by
                ' 5000.
                If .Item("30").Total > ValorExento30 Then
                    .Item("EX30").Total = ValorExento30
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = ValorExento30
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' A total at or under the remaining exemption is wholly exempt, so PGR2 gains
                    ' 0 in this branch.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    '       31 PTU PAGO
    '       15 DIAS DE SALARIO MINIMO ZONA A
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' PTU uses the capture cascade for its amount, then splits off an exempt part per payment
        ' without consulting annual accumulations.
        Try
            Dim ValorExento As Double
            With mCONCEPTOS
                If .Item("31").Cap1 <> 0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then
                    .Item("31").Total = .Item("31").Cap3
                End If
                ' Exemption is 15 times the minimum wage returned by GetSalarioMinimo_ for this
                ' worker and period. Example: 200 gives 3000, so a Total of 5000 yields EX31 3000
                ' and Gravado 2000.
                ValorExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' Only the taxed excess reaches PGR2; when Total is at or under the exemption,
                ' EX31 equals Total and PGR2 gains 0.
                If .Item("31").Total > ValorExento Then
                    .Item("EX31").Total = ValorExento
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = ValorExento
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

    '  31A COMPENSACION PTU
    Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same cascade as concept 24, with all of it taxed and summed into PGR1.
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

    '  31B GARANTIA PTU
    Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same cascade as concept 24, with all of it taxed and summed into PGR1.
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

    '  31C COMPENSACION PTU
    Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only Cap1 is used, and only when the concept is captured; otherwise Total keeps
                ' its prior value.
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

    '  32B GRATIF RETIRO
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 then Cap2 is used, else Total becomes 0. When not captured,
                ' Total is left as it was.
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                ' This concept feeds PGR2 rather than PGR1, and all of it is taxed.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    '  40 PREMIO DE PUNTUALIDAD
    Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ldtrows As DataRow()
                Dim strSelect As String = ""
                With mTRABAJADOR
                    With mPERIODO
                        ' Filter for gdtFALTAS: rows for this worker's key whose fha194 lies
                        ' between the period's cut dates, written as dd/MM/yyyy, with tipo F or S.
                        strSelect = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                            " and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                    End With
                End With
                ldtrows = gdtFALTAS.Select(strSelect)
                ' Any single matching row is enough to cancel the award when it is not captured.
                Dim Faltas As Double = ldtrows.Length
                Dim SalarioMinimo As Double


                ' Captured amounts override the calculation, and absences are not consulted in
                ' that case. If all captures are 0, Total keeps its prior value.
                If mCONCEPTOS.Item("40").Capturado Then
                    If .Item("40").Cap1 <> 0 Then
                        mCONCEPTOS("40").Total = .Item("40").Cap1

                    ElseIf .Item("40").Cap2 <> 0 Then
                        mCONCEPTOS("40").Total = .Item("40").Cap2
                    ElseIf .Item("40").Cap3 <> 0 Then
                        mCONCEPTOS("40").Total = .Item("40").Cap3
                    End If
                Else
                    ' With no absences, the worker type's first letter selects the parameters: S
                    ' uses the Sc/Sp pair and anything else uses Cc/Cp.
                    If Faltas >= 1 Then
                        mCONCEPTOS("40").Total = 0
                    Else
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' A fixed amount (Sc or Cc) takes priority over a rate (Sp or Cp). A rate
                        ' is applied to the sum of concepts 01, 02P, 05 and 20; example: 0.1 times
                        ' 5000 gives 500. If both parameters are 0, Total is not touched.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            ' Premio de Puntualidadad  
                            If gPARAMS02.PremioPuntualidadSc <> 0 Then
                                mCONCEPTOS("40").Total = gPARAMS02.PremioPuntualidadSc
                            ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                                mCONCEPTOS("40").Total = (mCONCEPTOS("01").Total + mCONCEPTOS("02P").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total) * gPARAMS02.PremioPuntualidadSp
                            End If
                        Else
                            ' Premio de Puntualidadad  
                            If gPARAMS02.PremioPuntualidadCc <> 0 Then
                                mCONCEPTOS("40").Total = gPARAMS02.PremioPuntualidadCc
                            ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                mCONCEPTOS("40").Total = (mCONCEPTOS("01").Total + mCONCEPTOS("02P").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total) * gPARAMS02.PremioPuntualidadCp
                            End If
                        End If
                        ' Punt+Asis S/C
                        If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" AndAlso gPARAMS02.PremioPuntualidadSc <> 0) OrElse (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" AndAlso gPARAMS02.PremioPuntualidadCc <> 0) Then
                            ' The fixed award is prorated by days: DVIG, DVAC and DPXP must
                            ' already be filled. Example: 200 fixed, Dias 15, 12 days counted
                            ' gives 160. Only the fixed parameter of this worker's type triggers
                            ' it, so a percentage-based total is not prorated again.
                            mCONCEPTOS("40").Total = mCONCEPTOS("40").Total / mPERIODO.Dias * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPXP").Total)
                        End If
                    End If
                End If
                ' totales
                .Item("PGR1").Total += .Item("40").Total
                ' Unlike the earlier concepts, this award is also added to PERC besides PGR1, and
                ' it is fully taxed.
                .Item("PERC").Total += .Item("40").Total
                mCONCEPTOS("40").Exento = 0
                mCONCEPTOS("40").Gravado = mCONCEPTOS("40").Total - mCONCEPTOS("40").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function

    '  41 PREMIO DE ASISTENCIA
    Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Mirrors the punctuality award: the same absence query, the same capture override and the
        ' same fixed-over-rate choice, using the PremioAsistencia parameters.
        Try
            With mCONCEPTOS
                Dim ldtrows As DataRow()
                Dim strSelect As String = ""
                With mTRABAJADOR
                    With mPERIODO
                        strSelect = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                            " and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                    End With
                End With
                ldtrows = gdtFALTAS.Select(strSelect)
                Dim Faltas As Double = ldtrows.Length
                Dim SalarioMinimo As Double

                ' Captured Cap1 to Cap3 replace the calculated award, whatever the absence count.
                If mCONCEPTOS.Item("41").Capturado Then
                    If .Item("41").Cap1 <> 0 Then
                        mCONCEPTOS("41").Total = .Item("41").Cap1
                    ElseIf .Item("41").Cap2 <> 0 Then
                        mCONCEPTOS("41").Total = .Item("41").Cap2
                    ElseIf .Item("41").Cap3 <> 0 Then
                        mCONCEPTOS("41").Total = .Item("41").Cap3
                    End If
                Else
                    ' One or more absence rows in the cut range set the award to 0.
                    If Faltas >= 1 Then
                        mCONCEPTOS("41").Total = 0
                    Else
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The first letter S picks PremioAsistenciaSc/Sp; any other type picks
                        ' Cc/Cp. The rate base is again concepts 01, 02P, 05 and 20.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            ' Premio de Asistencia 
                            If gPARAMS02.PremioAsistenciaSc <> 0 Then
                                mCONCEPTOS("41").Total = gPARAMS02.PremioAsistenciaSc
                            ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                                mCONCEPTOS("41").Total = (mCONCEPTOS("01").Total + mCONCEPTOS("02P").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total) * gPARAMS02.PremioAsistenciaSp
                            End If
                        Else
                            ' Premio de Asistencia 
                            If gPARAMS02.PremioAsistenciaCc <> 0 Then
                                mCONCEPTOS("41").Total = gPARAMS02.PremioAsistenciaCc
                            ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                                mCONCEPTOS("41").Total = (mCONCEPTOS("01").Total + mCONCEPTOS("02P").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total) * gPARAMS02.PremioAsistenciaCp
                            End If
                        End If

                        ' Punt+Asis S/C
                        If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" AndAlso gPARAMS02.PremioAsistenciaSc <> 0) OrElse (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" AndAlso gPARAMS02.PremioAsistenciaCc <> 0) Then
                            ' The same proration as for punctuality. Example: 300 fixed, Dias
                            ' 15, 10 days counted gives 200. Only the fixed parameter of this
                            ' worker's type triggers it.
                            mCONCEPTOS("41").Total = mCONCEPTOS("41").Total / mPERIODO.Dias * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPXP").Total)
                        End If

                    End If
                End If

                ' totales
                .Item("PGR1").Total += .Item("41").Total
                ' Added to both PGR1 and PERC, with no exempt part.
                .Item("PERC").Total += .Item("41").Total

                mCONCEPTOS("41").Exento = 0
                mCONCEPTOS("41").Gravado = mCONCEPTOS("41").Total - mCONCEPTOS("41").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function

    '  42 FONDO DE AHORRO
    '   FORMULA
    '   SUELDO DIARIO	*	DIAS PERIODO	*	FONDO DE AHORRO	=	"Total"
    '   Y SI EL "Total"  > Salario Minimo Zona A * 10 * 0.13 / 2   
    '   FORMULA 
    '   ( Salario Minimo Zona A * 10 * 0.13 ) / 2 
    Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The savings contribution is either captured or built from a capped base plus separate
        ' parts for concepts 05 and 14. It is then mirrored into 54A, 54 and EX42 as fully exempt.
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim SalarioMinimoMensual As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Cap is the minimum wage times 30, times 10, times 0.13, then halved.
                        ' Example: 200 gives 7800, halved to 3900.
                        Dim ValorMaximoCalculado As Double = SalarioMinimoMensual * 30 * 10 * 0.13
                        ValorMaximoCalculado = ValorMaximoCalculado / 2
                        Dim Dias As Integer = mPERIODO.Dias
                        ' Counted days are the sum of the DVIG, DVAC and DPXP totals, stored as an
                        ' Integer.
                        Dim DiasPeriodo As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total
                        Dim FondoAhorro As Double

                        Dim FondoAhorroEX95 As Double
                        Dim FondoAhorroJubilaP As Double
                        Dim FondoAhorroSindicaP As Double

                        ' When captured, the first nonzero of Cap1 to Cap3 is used directly, or 0
                        ' if none; no cap or extra parts are applied.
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
                            FondoAhorro = .Item("42").Total
                        Else

                            ' 04072018
                            If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                                FondoAhorroSindicaP = gPARAMS02.FondoAhorroSp
                            Else
                                FondoAhorroSindicaP = gPARAMS02.FondoAhorroCp
                            End If
                            ' 01072018 monto con sindicalizado   
                            FondoAhorro = mTRABAJADOR.SueldoDiario * Dias * FondoAhorroSindicaP
                            ' The trial amount SueldoDiario times Dias times the rate only selects
                            ' the branch. Within the cap, the rate is applied to the totals of 01,
                            ' 02P and 20. Above it, the cap is spread per day: 3900 / 15 times 12
                            ' counted days gives 3120.
                            If FondoAhorro <= ValorMaximoCalculado Then
                                FondoAhorro = (mCONCEPTOS("01").Total + mCONCEPTOS("02P").Total + mCONCEPTOS("20").Total) * FondoAhorroSindicaP
                            Else
                                FondoAhorro = ValorMaximoCalculado / 15 * DiasPeriodo
                            End If

                            ' Concept 05 contributes the rate times its total. Above the cap, this
                            ' becomes the cap per period day times the days that 05 represents at
                            ' SueldoDiario.
                            If .Item("05").Total >= 0 Then
                                FondoAhorroEX95 = (.Item("05").Total * (FondoAhorroSindicaP))
                                If FondoAhorroEX95 > ValorMaximoCalculado Then FondoAhorroEX95 = ValorMaximoCalculado / Dias * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                            End If

                            ' Concept 14 adds the rate times its total, with no cap.
                            If .Item("14").Total <> 0 Then FondoAhorroJubilaP = .Item("14").Total * FondoAhorroSindicaP

                            FondoAhorro += FondoAhorroEX95
                            FondoAhorro += FondoAhorroJubilaP
                        End If

                        ' The same figure goes to 42, 54A, 54 and EX42, so these concepts always
                        ' agree after this call.
                        mCONCEPTOS("42").Total = FondoAhorro
                        mCONCEPTOS("54A").Total = FondoAhorro
                        mCONCEPTOS("54").Total = FondoAhorro
                        mCONCEPTOS("EX42").Total = FondoAhorro
                        ' EXEN is a running exempt sum, and concept 42 is wholly exempt with
                        ' Gravado 0.
                        .Item("EXEN").Total += mCONCEPTOS("EX42").Total
                        mCONCEPTOS("42").Exento = FondoAhorro
                        mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '  42A FONDO AHORRO INTERES  
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        ' Interest on the fund follows the capture cascade, setting Total to 0 when captured with
        ' all amounts 0, and leaving it unchanged when not captured.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("42A")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            End If
            ' The whole amount is exempt, and it is added to EX44, which concept 44 also
            ' increments, so EX44 ends up holding both.
            mCONCEPTO.Exento = mCONCEPTO.Total
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            mCONCEPTOS("EX44").Total += mCONCEPTO.Exento 'v26
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    '  44 DEVOLUCION FONDO DE AHORRO TRABAJADOR  
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured refund uses the first nonzero of Cap1 to Cap3, or 0 if none.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("44")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                'por la perdida fiscal arrastrable de los anios anteriores el complemento se neteara la cantidad depositada al trabajador del fondo de ahorro
                'restando los conceptos 54 y 71
                mCONCEPTO.Total = mANUALES("54").AcumuladoAnual - (mANUALES("71").AcumuladoAnual / 2)
            End If
            ' The refund is fully exempt and accumulates into EX44 together with concept 42A.
            mCONCEPTO.Exento = mCONCEPTO.Total
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            mCONCEPTOS("EX44").Total += mCONCEPTO.Exento 'v26
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

End Class
