' Computes each pay concept's Total, Exento and Gravado for one worker and period by reading and
' writing entries of the shared mCONCEPTOS collection, which is keyed by concept code. Most
' perceptions take a captured amount from Cap1, Cap2 or Cap3 and add it with += to the group entry
' PGR1 or PGR2. Those group entries therefore accumulate across calls, so they must start each
' worker's run at the right value, and each method should run once. Aguinaldo and PTU split their
' total into an exempt part capped by minimum-wage multiples, and record that part in EX30 or
' EX31. Punctuality and attendance premiums derive their amounts from gPARAMS02 rates and from day
' counts such as DVIG, DAUS and DNOM, which must already be filled. Every method catches its
' exceptions and shows them in a message box prefixed with its name, and entries written before
' the failure stay as they are.
Partial Public Class CLS_CALDENOR
    Implements I_FORMULARIO

#Region " Percepciones "

    ''' <summary>
    ''' Total is cleared first, so an uncaptured concept contributes 0, while a captured one takes
    ''' Cap1. The whole amount is added to PGR1 and is fully taxable: Exento is 0, so Gravado equals
    ''' Total. Concepts 28, 29 and 29B below follow exactly these steps.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim p = mPERIODO
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ' Ayuda defuncion
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim p = mPERIODO
                ' Same clear, capture and PGR1 steps as 27E, applied to concept 28.
                .Item("28").Total = 0
                If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as 27E for concept 29. p_29_OTRAS_PERCEPCIONES_ below also writes concept 29 and
    ''' adds it to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim p = mPERIODO
                .Item("29").Total = 0
                If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim p = mPERIODO
                ' Same steps as 27E for concept 29B.
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado. For example,
    ''' Cap1 0, Cap2 500 and Cap3 200 give a Total of 500. Total is not cleared, so when all three
    ''' are 0 it keeps whatever value the entry already held, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0.0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0.0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0.0 Then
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
    ''' Splits the bonus against an annual exempt allowance of 30 zone minimum wages, less what EX30
    ''' has already accumulated in mANUALES. The exempt part goes to EX30 and to the concept's
    ''' Exento, and only the taxable excess is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'mANUALES : EX30
            With mCONCEPTOS
                ' When captured, Cap1 is a number of days paid at SueldoDiario; if Cap1 is 0, Cap2
                ' is taken as a ready amount; if both are 0, Total is 0. When uncaptured, Cap1 is
                ' also multiplied by SueldoDiario, so an empty Cap1 yields 0.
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
                Dim ExentoDelSalario As Double = gPARAMS02.SalarioMinimoZona * 30
                ' Comparing the string forms means an exact textual match leaves no allowance, and
                ' any other value has the accumulated exempt amount subtracted.
                If CStr(ExentoDelSalario) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                    ExentoDelSalario = 0
                Else
                    ExentoDelSalario = ExentoDelSalario - (mANUALES("EX30").AcumuladoAnual)
                End If
                ' A remainder of zero or less becomes 0.01, so the allowance used below is never
                ' zero or negative.
                ExentoDelSalario = IIf(ExentoDelSalario <= 0, 0.01, ExentoDelSalario)
                ' Example: a zone minimum of 100 gives 3000, and with 1000 already in EX30 the
                ' remainder is 2000. A Total of 2500 gives EX30 2000 and Gravado 500, and PGR2
                ' grows by 500. A Total of 1500 is fully exempt and adds 0 to PGR2.
                If .Item("30").Total > ExentoDelSalario Then
                    .Item("EX30").Total = ExentoDelSalario
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = ExentoDelSalario
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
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
    ''' Caps the exempt part at 30 zone minimum wages per call. It does not subtract the annual EX30
    ''' accumulation, because mANUALES is not read, and it adds nothing to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim qryDIASAGUINALDO As Integer
            Dim DiasAguinaldo As Integer
            Dim factor As Double
            Dim TABLA As DataTable
            Dim dataROW As DataRow()
            With mCONCEPTOS
                'MANUALES : EX30
                Dim cMINIMOZ As Double = gPARAMS02.SalarioMinimoZona
                Dim ExentoDelSalario = cMINIMOZ * 30
                ' Days in the month of the period's start date; the value is used only to detect
                ' 31-day months.
                Dim Kdias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    ' A Total below 30 minimum wages is fully exempt; otherwise exactly the
                    ' allowance is exempt and the rest is taxable. The same split is repeated for
                    ' computed amounts below.
                    If ExentoDelSalario > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = ExentoDelSalario
                        .Item("30").Gravado = .Item("30").Total - ExentoDelSalario
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim KDay As Integer = 0
                    ' One extra day is paid only when all five conditions hold: the month has 31
                    ' days, the period category starts with Q, the period closes the month, the
                    ' worker type starts with C, and PagoConfianza is set.
                    If Kdias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        KDay = 1
                    End If

                    ' Completed years plus 1, so the first year key is 1. The key is matched as text against antiguedad.
                    qryDIASAGUINALDO = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    TABLA = MOD_TABLAS.dbTIPOSINTEGRACION
                    ' Looks up the aguinaldo days by worker type and seniority key. If no row
                    ' matches, factor stays at its default of 0, so Cap1 and Total both become 0.
                    dataROW = TABLA.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(qryDIASAGUINALDO) & "'")
                    If dataROW.Length > 0 Then
                        DiasAguinaldo = CInt(dataROW(0).Item("dias_aguinaldo"))
                        factor = DiasAguinaldo / 365
                    End If
                    ' Cap1 is overwritten with the computed daily factor, so later reads of Cap1
                    ' see the factor rather than a captured value.
                    .Item("30").Cap1 = factor
                    ' Example: 15 aguinaldo days give a factor of 15/365. With DNOM 14, DPEND 0,
                    ' KDay 1 and SueldoDiario 365, Total = 15/365 × 15 × 365 = 225.
                    .Item("30").Total = ((factor * (.Item("DNOM").Total + .Item("DPEND").Total + KDay) * mTRABAJADOR.SueldoDiario))
                    If ExentoDelSalario > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = ExentoDelSalario
                        .Item("30").Gravado = .Item("30").Total - ExentoDelSalario
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured entry takes an amount: the first non-zero of Cap1, Cap2 and Cap3, or 0. An
    ''' uncaptured entry keeps its current Total. The exempt cap is 15 times the minimum wage
    ''' returned by GetSalarioMinimo_, and only the part above it goes to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'mANUALES : EX31
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The innermost With is mCONCEPTOS, so .Item resolves to concept entries,
                        ' not to worker or period members.
                        If .Item("31").Capturado Then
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
                        Dim ExentoDelSalario As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        ' Example: with a Total of 2000 and a cap of 1500, EX31 and Exento are
                        ' 1500, Gravado is 500, and PGR2 grows by 500.
                        If .Item("31").Total > ExentoDelSalario Then
                            .Item("EX31").Total = ExentoDelSalario
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = ExentoDelSalario
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike 27E, Total is not cleared when the entry is uncaptured, so its existing value is kept
    ''' and added to PGR1. The concept is fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the amount is Cap1 if non-zero, else Cap2, else 0; an uncaptured entry keeps
    ''' its current Total. The whole amount, not only a taxable excess, is added to PGR2, and all of
    ''' it is Gravado.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " Deducciones "
    ''' <summary>
    ''' Uncaptured amounts depend on CategoriaFactor. Category C uses PremioPuntualidadCp as a
    ''' multiple of the DF minimum wage per day worked, or else the flat PremioPuntualidadCc. Other
    ''' categories use PremioPuntualidadSp per day, or else PremioPuntualidadSc spread over 15 days.
    ''' Days worked are DVIG minus DAUS.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'si no esta capturado
        '      si es una etnia
        '          obten el premio de puntualidad en cp del parametro del día
        '      si es cualquier otro
        '          obten el bono de puntualidad en (quincena) sc del parametro del día

        Try
            With mTRABAJADOR
                Dim cMINIMO As Double = gPARAMS02.SalarioMinimoDf
                Dim cMINIMOZ As Double = gPARAMS02.SalarioMinimoZona
                Dim DNOM As Double = mCONCEPTOS("DNOM").Total 'dias normales
                ' Ceiling for uncaptured amounts: the DF minimum wage times normal days. Captured
                ' values bypass it.
                Dim cMAXIMO As Double = cMINIMO * DNOM

                With mCONCEPTOS("40")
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
                    Else
                        ' If neither rate for the category is above 0, Total is not assigned and
                        ' keeps its prior value, although the ceiling still applies to it.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = (cMINIMO * gPARAMS02.PremioPuntualidadCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else 'sindical
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = (cMINIMO * gPARAMS02.PremioPuntualidadSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Example: Sc 150 with DVIG 15 and DAUS 2 gives 150/15 × 13 = 130,
                                ' which is then checked against cMAXIMO.
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        ' Any amount at or above the ceiling becomes exactly the ceiling. When
                        ' DNOM is 0 the ceiling is 0, so a non-negative Total becomes 0.
                        If .Total >= cMAXIMO Then .Total = cMAXIMO
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured entry uses Cap1 directly. Otherwise only company 001 workers whose position codes
    ''' start with 188 (300), 187 (200) or 32 (200) get a fixed amount, which is zeroed if they have
    ''' absences. Other workers keep the entry's current Total.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Premio de puntualidad
        Try
            With mCONCEPTOS

                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    Dim faltas As Double
                    ' Absences are DAUS minus DIAST, floored at 0. Example: DAUS 2 and DIAST 1
                    ' give 1, which zeroes the premium; DAUS 1 and DIAST 3 give 0, which keeps it.
                    faltas = CDbl(.Item("DAUS").Total) - CDbl(.Item("DIAST").Total)
                    faltas = IIf(faltas < 0, 0, faltas)
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then .Item("40B").Total = 300
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then .Item("40B").Total = 200
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then .Item("40B").Total = 200

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And _
                    (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                        If faltas > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If
                End If

                ' Fully taxable. Neither this method nor the other two in this region adds to PGR1
                ' or PGR2.
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same structure as p_40_PremioPuntualidad, using the PremioAsistencia rates. For non-C
    ''' categories, however, the fortnightly Sc rate is checked before the per-day Sp rate, the
    ''' reverse of the punctuality order.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'si no esta capturado

        '      si es una etnia
        '          obten el premio de asistencia en cp del parametro del día
        '      si es cualquier otro
        '          obten el bono de asistencia en (quincena) sc del parametro del día

        Try
            With mTRABAJADOR
                Dim cMINIMO As Double = gPARAMS02.SalarioMinimoDf
                Dim cMINIMOZ As Double = gPARAMS02.SalarioMinimoZona
                Dim DNOM As Double = mCONCEPTOS("DNOM").Total 'dias normales
                Dim cMAXIMO As Double = cMINIMO * DNOM

                With mCONCEPTOS("41")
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
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = cMINIMO * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else 'sindical
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                ' Example: Sc 300 with DVIG 15 and DAUS 0 gives 300/15 × 15 = 300,
                                ' before the cMAXIMO ceiling is applied.
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = cMINIMO * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        ' Same ceiling as the punctuality premium, SalarioMinimoDf times DNOM,
                        ' applied only to computed amounts.
                        If .Total >= cMAXIMO Then .Total = cMAXIMO
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

#End Region

End Class
