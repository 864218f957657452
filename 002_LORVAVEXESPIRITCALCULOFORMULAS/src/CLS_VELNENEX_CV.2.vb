' Computes payroll perception concepts for one worker in one period. Each method reads a concept's
' captured inputs Cap1, Cap2 and Cap3 from mCONCEPTOS by its code, and writes Total, Exento and
' Gravado back into the same collection. Most methods add the full Total to the shared accumulator
' PGR1. The two concepts with exempt limits (30 and 31) add only the taxable excess to PGR2, and
' the attendance premiums also add to PERC. These accumulators only grow with +=, so each method
' must run once per calculation, after the concepts it reads (DVIG, DPEND, DVAC, DPXP, 01, 02P,
' 05, 20); a caught exception is only shown in a message box, so a failure can leave the
' accumulators partly updated.
Imports LORVAVEX.ESPIRIT.CLASES_GENERALES

Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO
    ''' <summary>
    ''' Captured holiday premium. With both Cap1 and Cap2 set, Cap1 days of SueldoDiario are paid at
    ''' Cap2 percent: 6 × 500 × 25/100 = 750. Otherwise Cap3 is taken as a fixed amount. When no
    ''' branch applies, or the concept is not captured, the existing Total is kept and still added
    ''' to PGR1. The whole amount is taxable.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    ' The percentage path needs both inputs nonzero, so a Cap1 without a Cap2
                    ' falls through to Cap3.
                    If .Item("21A").Cap1 <> 0 And .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ' Cap3 is used as an amount, not multiplied by SueldoDiario.
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the Total, in that priority. With all three
    ''' zero, the Total keeps whatever it held before. The amount is fully taxable and added to
    ''' PGR1. Concepts 24, 24A, 27, 29, 31A and 31B use this same pattern.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Other perceptions. Cap1 is a daily rate paid over the DVIG plus DPEND days: Cap1 50 with
    ''' DVIG 14 and DPEND 1 gives 750. Cap2 or Cap3 give a fixed amount. Unlike the simpler
    ''' concepts, a captured concept with all inputs zero is reset to 0 instead of keeping its old
    ''' Total. DVIG and DPEND must already be computed.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim totalOtrasPercepciones As Double = 0
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("23").Capturado Then
                        If .Item("23").Cap1 <> 0 Then
                            .Item("23").Total = .Item("23").Cap1 * (.Item("DVIG").Total + .Item("DPEND").Total)
                        ElseIf .Item("23").Cap2 <> 0 Then
                            .Item("23").Total = .Item("23").Cap2
                        ElseIf .Item("23").Cap3 <> 0 Then
                            .Item("23").Total = .Item("23").Cap3
                        Else
                            .Item("23").Total = 0
                        End If
                    End If
                    .Item("PGR1").Total += .Item("23").Total
                    .Item("23").Exento = 0
                    .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Year-end bonus with an annual exempt limit. When captured, Cap1 is a number of days at
    ''' SueldoDiario and Cap2 is a fixed amount. When not captured, Cap1 days are still applied,
    ''' which gives 0 if Cap1 is 0. The limit is 30 days of UMA_Diario or of SalarioMinimoDf, chosen
    ''' by the concept's Exento_UMA flag, minus the exempt amount already accumulated this year in
    ''' EX30 of mANUALES. The method is Overridable, so a derived class may replace this rule.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
                Dim mConceptoExentoDef As Double
                ' IIf evaluates both arguments before choosing, so both parameter values are
                ' always read.
                mConceptoExentoDef = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' Equality is tested on the string forms of the two Doubles. When they print the
                ' same, no exemption remains; otherwise the accumulated amount is subtracted. For
                ' example, UMA_Diario 100 gives 3000, and with 1000 already exempt, 2000 remains.
                If CStr(mConceptoExentoDef) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mConceptoExentoDef = 0
                Else
                    mConceptoExentoDef -= mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' Clamping at zero keeps an annual accumulation above the limit from producing a
                ' negative exemption.
                mConceptoExentoDef = IIf(mConceptoExentoDef <= 0, 0, mConceptoExentoDef)
                ' Above the limit, only the remaining exemption goes to EX30 and the rest is
                ' taxable. A Total of 5000 against 2000 gives EX30 2000 and Gravado 3000, and PGR2
                ' grows by 3000. Otherwise the whole Total is exempt and PGR2 grows by 0.
                If .Item("30").Total > mConceptoExentoDef Then
                    .Item("EX30").Total = mConceptoExentoDef
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mConceptoExentoDef
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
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
    ''' <summary>
    ''' Profit-sharing payment. It takes the first nonzero Cap value, then exempts up to 15 days of
    ''' UMA_Diario or SalarioMinimoDf. No annual accumulation is subtracted, so the full 15-day
    ''' limit applies on every call. For example, UMA_Diario 100 gives 1500, and a Total of 2000
    ''' splits into 1500 exempt and 500 taxable, which is added to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31").Cap1 <> 0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then
                    .Item("31").Total = .Item("31").Cap3
                End If
                Dim mConceptoExentoDef As Double
                mConceptoExentoDef = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > mConceptoExentoDef Then
                    .Item("EX31").Total = mConceptoExentoDef
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mConceptoExentoDef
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
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Only Cap1 is read, and only when the concept is captured. Otherwise the prior Total is added
    ''' to PGR1 unchanged.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31C").Capturado Then .Item("31C").Total = .Item("31C").Cap1
                .Item("PGR1").Total += .Item("31C").Total
                .Item("31C").Exento = 0
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the Total from Cap1 only when captured. Unlike the other concepts, it touches no
    ''' accumulator and leaves Exento and Gravado as they were.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then .Item("32B").Total = .Item("32B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Punctuality premium. A captured concept takes the first nonzero Cap value and ignores
    ''' absences. Otherwise any absence in the cut-off range makes the premium 0. With no absences,
    ''' the amount comes from parameters chosen by the first letter of TipoTrabajador: "S" uses the
    ''' Sc/Sp pair and any other letter uses the Cc/Cp pair. A fixed amount wins over a rate, and
    ''' the rate multiplies the sum of concepts 01, 02P, 05 and 20.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Builds a DataTable.Select filter for this worker's F or S rows between the
                ' period's cut-off dates. Single quotes in the key are doubled so the string
                ' literal stays well formed, and the dates are written as dd/MM/yyyy text.
                Dim mFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                Dim mFaltas() As DataRow = gdtFALTAS.Select(mFiltro)
                ' Only the row count is used, and a single matching row is enough to cancel the
                ' premium.
                Dim mNumFaltas As Double = mFaltas.Length
                Dim mCantAUsar As Double
                If .Item("40").Capturado Then
                    If .Item("40").Cap1 <> 0 Then
                        .Item("40").Total = .Item("40").Cap1
                    ElseIf .Item("40").Cap2 <> 0 Then
                        .Item("40").Total = .Item("40").Cap2
                    ElseIf .Item("40").Cap3 <> 0 Then
                        .Item("40").Total = .Item("40").Cap3
                    End If
                Else

                    If mNumFaltas >= 1 Then
                        .Item("40").Total = 0
                    Else
                        mCantAUsar = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            If gPARAMS02.PremioPuntualidadSc <> 0 Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadSc
                            ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                                ' For example, concepts 01, 02P, 05 and 20 summing to 4000 with a
                                ' rate of 0.1 give 400. If both parameters of the type are zero,
                                ' the Total keeps its previous value.
                                .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadSp
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadCc <> 0 Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadCc
                            ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                            End If
                        End If
                        If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" AndAlso gPARAMS02.PremioPuntualidadSc <> 0) OrElse (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" AndAlso gPARAMS02.PremioPuntualidadCc <> 0) Then
                            ' Prorates the amount by the days that count. For example, 300 with
                            ' Dias 15 and DVIG+DVAC+DPXP of 12 gives 240. This step runs only
                            ' when the fixed parameter of this worker's type is nonzero.
                            .Item("40").Total = (.Item("40").Total / mPERIODO.Dias) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        End If
                    End If
                End If
                ' Besides PGR1, this premium is also added to PERC. In this class only p_40 and
                ' p_41 feed PERC.
                .Item("PGR1").Total += .Item("40").Total
                .Item("PERC").Total += .Item("40").Total
                .Item("40").Exento = 0
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance premium, computed the same way as p_40 but with concept 41 and the
    ''' PremioAsistencia parameters. The absence filter is identical, so the same absence rows
    ''' cancel both premiums.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                Dim mFaltas() As DataRow = gdtFALTAS.Select(mFiltro)
                Dim mNumFaltas As Double = mFaltas.Length
                Dim mCantAUsar As Double
                If .Item("41").Capturado Then
                    If .Item("41").Cap1 <> 0 Then
                        .Item("41").Total = .Item("41").Cap1
                    ElseIf .Item("41").Cap2 <> 0 Then
                        .Item("41").Total = .Item("41").Cap2
                    ElseIf .Item("41").Cap3 <> 0 Then
                        .Item("41").Total = .Item("41").Cap3
                    End If
                Else
                    ' One matching absence row zeroes the premium, whatever the parameters say.
                    If mNumFaltas >= 1 Then
                        .Item("41").Total = 0
                    Else
                        mCantAUsar = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            If gPARAMS02.PremioAsistenciaSc <> 0 Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaSc
                            ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaSp
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaCc <> 0 Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaCc
                            ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                            End If
                        End If

                        ' Same proration as in p_40. A worker whose DVIG, DVAC and DPXP days fall
                        ' short of Dias gets a proportional share of the fixed amount, while a
                        ' rate-based amount is left as computed.
                        If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" AndAlso gPARAMS02.PremioAsistenciaSc <> 0) OrElse (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" AndAlso gPARAMS02.PremioAsistenciaCc <> 0) Then
                            .Item("41").Total = (.Item("41").Total / mPERIODO.Dias) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("41").Total
                .Item("PERC").Total += .Item("41").Total
                .Item("41").Exento = 0
                .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function
End Class
