' Computes payroll perception concepts for one worker and period by writing into the shared
' mCONCEPTOS collection rather than returning values. Each method sets a concept's Total from its
' captured fields (Cap1–Cap3) or from a formula, then adds that Total, or only its taxable part
' for concept 30, to one of the accumulators PGR1, PGR2 or PGR3, and sets Exento and Gravado.
' Because accumulators use +=, each method must run once per calculation on freshly reset totals,
' or amounts are counted twice. Concept 40 reads the day totals DVIG, DIAS and DPEND, so those
' must already hold the period's values; concept 30 reads annual accumulations from a separate
' collection.
Option Strict Off
Option Explicit On

Imports CLASESGLOBAL.TABLAS

Partial Public Class CLS_BRISAVAN : Implements I_FORMULARIO

#Region "PERCEPCIONES"


    ''' <summary>
    ''' Total becomes the first nonzero of Cap1, Cap2, Cap3. If all three are zero, Total keeps
    ''' whatever value it already had, and that value is still added to PGR1. With no exempt part,
    ''' Gravado equals Total. The function declares no return type and returns nothing; its only
    ''' output is the changed collection.
    ''' </summary>
    Public Function p_23_AYUDA_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2
                ElseIf .Item("23").Cap3 <> 0 Then
                    .Item("23").Total = .Item("23").Cap3
                End If

                ' PERCEPCIONES GRAVADAS
                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                'Gravado Total Capturado 
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch EX As Exception
            ' Exceptions are shown in a message box and swallowed, so anything written before the
            ' failure (for example PGR1 already increased) stays in place and the caller carries
            ' on.
            MessageBox.Show("p_23_AYUDA_ALIMENTOS_() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero rule as concept 23, except that Cap1 is multiplied by 9 while
    ''' Cap2 and Cap3 are taken as plain amounts. For example, Cap1 = 50 gives Total 450, but Cap1 =
    ''' 0 with Cap2 = 50 gives 50.
    ''' </summary>
    Public Function p_24_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1 * 9
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                ' PERCEPCIONES GRAVADAS
                .Item("PGR1").Total += .Item("24").Total

                'Gravado Total Capturado 
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_24_AYUDA_TRANSPORTE_() : " & EX.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is recomputed only when Capturado is set. Otherwise the existing Total is carried
    ''' unchanged into PGR2 rather than PGR1, and it is fully taxable.
    ''' </summary>
    Public Function p_25_GARANTIA_COMPENSAT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Capturado Then
                    If .Item("25").Cap1 <> 0 Then
                        .Item("25").Total = .Item("25").Cap1
                    ElseIf .Item("25").Cap2 <> 0 Then
                        .Item("25").Total = .Item("25").Cap2
                    ElseIf .Item("25").Cap3 <> 0 Then
                        .Item("25").Total = .Item("25").Cap3
                    End If
                End If

                ' PERCEPCIONES GRAVADAS
                .Item("PGR2").Total += .Item("25").Total

                'Gravado Total Capturado 
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_25_GARANTIA_COMPENSAT_() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Plain amount concept with the first-nonzero rule. It feeds PGR1 and has no exempt part.
    ''' </summary>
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

                ' PERCEPCIONES GRAVADAS
                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                'Gravado Total Capturado 
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 27: first nonzero capture, added to PGR1, fully taxable.
    ''' </summary>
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


                ' PERCEPCIONES GRAVADAS
                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                'Gravado Total Capturado 
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & EX.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 is a count multiplied by SueldoDiario. Both branches end with Cap1 × SueldoDiario (zero
    ''' when Cap1 is zero), so Capturado does not change the amount. Only the part above the
    ''' remaining annual exempt cap is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado Then 'save info from admin
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            ' calculo exento
            Dim vEx_t30 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            ' restar ex ya usado
            vEx_t30 = vEx_t30 - mANUALES.Item("EX30").AcumuladoAnual
            vEx_t30 = IIf(vEx_t30 < 0, 0, vEx_t30)

            ' Continuing the example, Cap1 = 40 and SueldoDiario = 300 give Total 12000. That
            ' exceeds 5000, so EX30 and Exento become 5000, while Gravado and the PGR2 increment
            ' are 7000. EX30.Total is assigned, not accumulated.
            If mCONCEPTOS.Item("30").Total > vEx_t30 Then
                mCONCEPTOS.Item("EX30").Total = vEx_t30
                ' PERCEPCIONES GRAVADAS
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = vEx_t30
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' When Total fits within the cap, the whole amount is exempt: PGR2 gains zero and
                ' Gravado is zero.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                ' PERCEPCIONES GRAVADAS
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If


        Catch EX As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & EX.Message)
        End Try
    End Function


    ''' <summary>
    ''' PTU payment is the only concept here that feeds PGR3. It is fully taxable and uses the
    ''' first-nonzero capture rule.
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


                ' PERCEPCIONES GRAVADAS
                .Item("PGR3").Total += .Item("31").Total

                'Gravado Total Capturado 
                .Item("31").Exento = 0
                .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & EX.Message)
        End Try
    End Function


    ''' <summary>
    ''' Compensation for PTU is an amount concept, but unlike concept 31 it accumulates into PGR1.
    ''' </summary>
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


                ' PERCEPCIONES GRAVADAS
                .Item("PGR1").Total += .Item("31A").Total

                'Gravado Total Capturado 
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' When Capturado is set, only Cap1 counts and Cap2/Cap3 are ignored. Otherwise the existing
    ''' Total is kept and added to PGR2 as fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then 'save info from admin
                    If .Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                ' PERCEPCIONES GRAVADAS
                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & EX.Message)
        End Try
    End Function


    ''' <summary>
    ''' Punctuality premium. A captured value overrides the formula. Otherwise the amount depends on
    ''' the worker type: fixed half-month amounts for C and SA/SB types, and for the SBA/SBD/SBE/SBG
    ''' group an amount reduced by absences, incapacities and partial-period entry. The result is
    ''' added to both PGR1 and PERC.
    ''' </summary>
    Public Overridable Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ii As Integer = 0
                Dim jj As Integer = 0
                Dim incapacidades As Integer = 0
                Dim tBendiciones As Integer = 0

                Dim ResPPtul As Boolean = False
                Dim ubica As DataRow()
                ' Two minimum-wage bases are used: SueldoMin (from GetSalarioMinimo_) for the
                ' SBA/SBD/SBE/SBG group, and SMin (gPARAMS02.SalarioMinimoDf) for the C, SA and
                ' SB/SBB/SBF types.
                Dim SueldoMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                Dim SMin As Double = gPARAMS02.SalarioMinimoDf
                ' The captured Cap1 is used as-is and is not prorated by days.
                If mCONCEPTOS.Item("40").Capturado Then
                    .Item("40").Total = .Item("40").Cap1
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                Else
                    Dim PremioPuntualidad As Double
                    ' Per-type rate. Types not listed, including every C type, leave
                    ' PremioPuntualidad at 0; the C types instead use
                    ' gPARAMS02.PremioPuntualidadCp.
                    Select Case mTRABAJADOR.TipoTrabajador.Trim
                        Case "SA", "SAA", "SAB"
                            PremioPuntualidad = 0.1
                        Case "SB", "SBB", "SBF"
                            PremioPuntualidad = 0
                        Case "SBA", "SBG"
                            PremioPuntualidad = 7.5
                        Case "SBD", "SBE"
                            PremioPuntualidad = 15
                    End Select

                    Select Case mTRABAJADOR.TipoTrabajador.Trim
                        Case "SBA", "SBD", "SBE", "SBG"
                            ' Counts the worker's rows within the cut-off dates. Faltas of tipo F
                            ' or S go to ii, tipo P goes to jj, and incapacity rows go to
                            ' incapacidades. Apostrophes in Clave are doubled so the filter
                            ' literal stays valid, and dates are compared in their dd/MM/yyyy text
                            ' form.
                            Dim vSql As String = "(cve146='" & Replace(mTRABAJADOR.Clave, "'", "''") & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                            ubica = gdtFALTAS.Select(vSql)
                            ii = ubica.Length

                            vSql = "(cve146='" & Replace(mTRABAJADOR.Clave, "'", "''") & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='P')"
                            ubica = gdtFALTAS.Select(vSql)
                            jj = ubica.Length

                            vSql = "(CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "') and (fecha>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                            ubica = gdtINCAPACIDADES.Select(vSql)
                            incapacidades = ubica.Length

                            ' If the last movement is A or R and falls inside the period,
                            ' tBendiciones is the number of days from that date to FechaFinal
                            ' inclusive, capped at 15. For example, a movement three days before
                            ' FechaFinal gives 3 + 1 = 4.
                            If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                                tBendiciones = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1
                                tBendiciones = IIf(tBendiciones <= 15, tBendiciones, 15)
                            End If
                    End Select

                    Select Case mTRABAJADOR.TipoTrabajador.Trim
                        Case "CA", "CB", "CC", "CE", "CEA", "CEB", "CEC", "CAB"
                            If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                                ' For C types entering during the period, the premium is scaled by
                                ' the worked-day totals. ResPPtul then blocks the second proration
                                ' below.
                                tBendiciones = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total
                                .Item("40").Total = SMin * gPARAMS02.PremioPuntualidadCp * 30 / 2 / 15 * tBendiciones ' premio se convierte en quincenal
                                ResPPtul = True
                            Else
                                ' Full half-month premium. For example, SMin 200 and
                                ' PremioPuntualidadCp 0.1 give 200 × 0.1 × 30 / 2 = 300.
                                .Item("40").Total = SMin * gPARAMS02.PremioPuntualidadCp * 30 / 2 ' premio se convierte en quincenal
                            End If
                        Case "CD"
                            .Item("40").Total = 0
                        Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"
                            ' SB, SBB and SBF have a rate of 0, so only SA, SAA and SAB get a
                            ' nonzero amount here (SMin × 0.1 × 15).
                            .Item("40").Total = SMin * PremioPuntualidad * 30 / 2
                        Case "SBA", "SBD", "SBE", "SBG"
                            ' Any F or S absence in the cut-off range cancels the premium
                            ' entirely.
                            If ii > 0 Then
                                .Item("40").Total = 0
                            ElseIf (jj > 0 Or incapacidades > 0) Then
                                If tBendiciones = 0 Then
                                    tBendiciones = 15
                                End If
                                ' Each P absence and each incapacity removes one fifteenth. For
                                ' example, with SBD (rate 15), SueldoMin 200, jj = 2 and no entry
                                ' this period, tBendiciones defaults to 15, giving 200 × 15 / 2 /
                                ' 15 × 13 = 1300.
                                .Item("40").Total = SueldoMin * PremioPuntualidad / 2 / 15 * (tBendiciones - (jj + incapacidades))
                            Else
                                If tBendiciones = 0 Then
                                    ' No incidents and no partial entry: a full half period, for
                                    ' example 200 × 15 / 2 = 1500 for SBD.
                                    .Item("40").Total = SueldoMin * PremioPuntualidad / 2
                                Else
                                    .Item("40").Total = SueldoMin * PremioPuntualidad / 2 / 15 * tBendiciones
                                End If
                            End If
                    End Select

                    ' C types with DiasAusentismo > 0 are prorated over a fixed 15 days. For
                    ' example, 300 / 15 × 12 worked days = 240. CD stays 0 because its total is
                    ' already zero.
                    If (Mid(mTRABAJADOR.TipoTrabajador, 1, 1) = "C") And (mTRABAJADOR.DiasAusentismo > 0) And ResPPtul = False Then
                        .Item("40").Total = .Item("40").Total / 15 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)
                    Else
                        ' C types with no ausentismo fall through this Select unchanged. SA/SB
                        ' types are prorated by mPERIODO.Dias instead of 15.
                        Select Case mTRABAJADOR.TipoTrabajador.Trim
                            Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"
                                .Item("40").Total = .Item("40").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)
                            Case "SBA", "SBD", "SBE", "SBG"
                                ' The SBA/SBD/SBE/SBG group is prorated here only when no incident
                                ' or partial entry applied, since those branches already scaled by
                                ' fifteenths.
                                If (ii = 0 And jj = 0 And incapacidades = 0 And tBendiciones = 0) Then
                                    .Item("40").Total = .Item("40").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)
                                End If
                        End Select

                    End If

                    ' PERCEPCIONES GRAVADAS
                    .Item("PGR1").Total += .Item("40").Total
                    ' PERC is increased only by concept 40 in this file, in both the captured and
                    ' the calculated paths.
                    .Item("PERC").Total += .Item("40").Total
                End If

                ' The premium has no exempt portion, so Gravado always equals Total.
                .Item("40").Exento = 0
                'Gravado Total Capturado 
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & EX.Message)
        End Try
    End Function


#End Region


End Class
