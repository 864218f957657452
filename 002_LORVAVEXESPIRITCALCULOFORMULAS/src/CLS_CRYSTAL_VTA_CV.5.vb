' Computes individual payroll concepts for one worker and one period by reading and writing items
' of a CLS_COLLECTION_CONCEPTOS keyed by concept code. Each routine takes either the captured
' inputs (Capturado and Cap1 to Cap3) or a formula, sets the item's Total, then splits it into
' Exento and Gravado; several routines also add into the shared accumulator items PGR1 or PGR2
' with +=. Results are written into the collection rather than returned, so the caller must fill
' the day-count items they read (DNOM, DVIG, DAUS, DPEND, DIAST) beforehand and run each routine
' once per calculation. Exempt limits come from gPARAMS02 as a multiple of UMA_Diario or
' SalarioMinimoDf, chosen per concept. An exception is shown in a message box and ends that
' routine, and items already written keep their values.
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_CALCULO
Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

#Region "PERCEPCIONES COMPLEMENTO"
    ''' <summary>
    ''' Total is overwritten with Cap1 only when the item is captured; otherwise it keeps the value
    ''' it already had, since nothing resets it here. The full Total is then added to PGR1 and
    ''' treated as fully taxed (Exento 0, Gravado equal to Total).
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then .Item("27B").Total = .Item("27B").Cap1
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0 : .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            ' The message carries the routine name; control returns to the caller normally, with
            ' whatever items were written before the error left as they are.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is reset to 0 first, so an uncaptured 27D contributes nothing, while a captured one
    ''' takes Cap1 as a plain amount. The amount is accumulated into PGR1 and is entirely gravado.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    mCONCEPTOS.Item("27D").Total = 0
                    If mCONCEPTOS.Item("27D").Capturado Then mCONCEPTOS.Item("27D").Total = mCONCEPTOS.Item("27D").Cap1
                    ' Because of +=, a second call within the same calculation adds the 27D amount
                    ' to PGR1 again.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27D").Total
                    mCONCEPTOS.Item("27D").Exento = 0 : mCONCEPTOS.Item("27D").Gravado = mCONCEPTOS.Item("27D").Total - mCONCEPTOS.Item("27D").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset, capture, accumulate and fully taxed split as p_27D_AYUDA_TRANSPORTE_, applied to
    ''' key 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    mCONCEPTOS.Item("27E").Total = 0
                    If mCONCEPTOS.Item("27E").Capturado Then mCONCEPTOS.Item("27E").Total = mCONCEPTOS.Item("27E").Cap1
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27E").Total
                    mCONCEPTOS.Item("27E").Exento = 0 : mCONCEPTOS.Item("27E").Gravado = mCONCEPTOS.Item("27E").Total - mCONCEPTOS.Item("27E").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset, capture, accumulate and fully taxed split as p_27D_AYUDA_TRANSPORTE_, applied to
    ''' key 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    mCONCEPTOS.Item("28").Total = 0
                    If mCONCEPTOS.Item("28").Capturado Then mCONCEPTOS.Item("28").Total = mCONCEPTOS.Item("28").Cap1
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("28").Total
                    mCONCEPTOS.Item("28").Exento = 0 : mCONCEPTOS.Item("28").Gravado = mCONCEPTOS.Item("28").Total - mCONCEPTOS.Item("28").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works on key 29, which p_29_OTRAS_PERCEPCIONES_ also writes; if both run in one calculation,
    ''' the 29 amount is added to PGR1 once per routine and the Total set by the later one stands.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    mCONCEPTOS.Item("29").Total = 0
                    If mCONCEPTOS.Item("29").Capturado Then mCONCEPTOS.Item("29").Total = mCONCEPTOS.Item("29").Cap1
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("29").Total
                    mCONCEPTOS.Item("29").Exento = 0 : mCONCEPTOS.Item("29").Gravado = mCONCEPTOS.Item("29").Total - mCONCEPTOS.Item("29").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset, capture, accumulate and fully taxed split as p_27D_AYUDA_TRANSPORTE_, applied to
    ''' key 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    mCONCEPTOS.Item("29B").Total = 0
                    If mCONCEPTOS.Item("29B").Capturado Then mCONCEPTOS.Item("29B").Total = mCONCEPTOS.Item("29B").Cap1
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("29B").Total
                    mCONCEPTOS.Item("29B").Exento = 0 : mCONCEPTOS.Item("29B").Gravado = mCONCEPTOS.Item("29B").Total - mCONCEPTOS.Item("29B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capturado is not checked; the first non-zero of Cap1, Cap2, Cap3 becomes Total, so Cap1 0,
    ''' Cap2 250 and Cap3 90 give 250. When all three are zero Total keeps its prior value, and that
    ''' value is still added to PGR1 as fully taxed.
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
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0 : .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable, so a derived class can replace this aguinaldo rule. Captured: Cap1 is a number
    ''' of days multiplied by SueldoDiario, else Cap2 is a direct amount, else 0. Uncaptured: Cap1
    ''' is still read as days. The exempt part is capped at 30 times the chosen daily base, reduced
    ''' by the exemption already accumulated this year in the mANUALES item EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' With Exento_UMA set the cap is 30 × UMA_Diario, otherwise 30 × SalarioMinimoDf; a
            ' base of 100 gives 3000.
            Dim Exento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Comparing the text forms makes values that print alike give exactly 0 rather than a
            ' tiny floating remainder; otherwise the annual accumulation is subtracted, so 3000 −
            ' 1000 leaves 2000 still exemptable.
            If CStr(Exento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                Exento = 0
            Else
                Exento -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' An accumulation larger than the cap gives a negative value, clamped here to 0 so the
            ' whole amount becomes taxable.
            Exento = IIf(Exento <= 0, 0, Exento)
            With mCONCEPTOS
                ' Example: Total 2500 with a remaining cap of 2000 gives EX30 2000, PGR2 += 500,
                ' Exento 2000, Gravado 500. In the other branch the whole Total is exempt, so PGR2
                ' grows by 0 and Gravado is 0.
                If .Item("30").Total > Exento Then
                    .Item("EX30").Total = Exento
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total ' era exento normal pero ya estba exento 17-ago-2020
                    .Item("30").Exento = Exento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total ' era exento normal pero ya estba exento
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Variant of the aguinaldo computed within a payroll period. Unlike p_30_AGUINALDO_, a
    ''' captured Cap1 is a finished amount, the cap of 30 × base is not reduced by any annual
    ''' accumulation, and PGR2 is not updated; EX30 receives the exempt part in both branches.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim anirec As Integer
                        Dim Bonohr_Configuracion As Integer
                        Dim Exento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim DxAño As Integer
                        Dim DiasAguinaldo() As DataRow
                        Dim Ant_aguinaldo As Integer
                        Dim Configuracion_dias_aguinaldo As Double
                        Exento = Exento * 30
                        ' DxAño holds the number of days in the month of the period's FechaInicial
                        ' (28 to 31); only the value 31 is tested below.
                        DxAño = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        If mCONCEPTOS.Item("30").Capturado Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                            ' Strictly greater: a Total equal to the cap goes to the else branch,
                            ' which yields the same split (all exempt, Gravado 0).
                            If Exento > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = Exento
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - Exento
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        Else
                            Bonohr_Configuracion = 0
                            ' One extra day is added only when the month has 31 days, the period's
                            ' Categoria starts with Q, IsMesFin is true, the worker's
                            ' TipoTrabajador starts with C and gPARAMS02.PagoConfianza is on.
                            ' Within the nested With blocks, .Categoria and .IsMesFin resolve to
                            ' mPERIODO, the innermost one.
                            If DxAño = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                                Bonohr_Configuracion = 1
                            End If
                            ' DateDiff by year counts calendar-year boundaries crossed, not
                            ' completed years; a hire in December with a period ending the
                            ' following January gives 1, plus one makes 2.
                            anirec = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            ' Filters the in-memory table by the worker's factor key and
                            ' seniority; single quotes in the key are doubled so the filter
                            ' expression stays valid, and anirec is compared as text.
                            DiasAguinaldo = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & anirec & "'")
                            ' Only the first matching row is used; with no match the factor stays
                            ' 0, so Total becomes 0 and nothing is exempt.
                            If DiasAguinaldo.Length > 0 Then
                                Ant_aguinaldo = DiasAguinaldo(0).Item("dias_aguinaldo")
                                ' Yearly days become a per-day factor, e.g. 15 / 365 ≈ 0.0411;
                                ' dias_aguinaldo passes through the Integer Ant_aguinaldo first.
                                Configuracion_dias_aguinaldo = Ant_aguinaldo / 365
                            End If
                            ' Cap1 is overwritten with the factor, so after an uncaptured run it
                            ' holds this computed value instead of an input.
                            mCONCEPTOS.Item("30").Cap1 = Configuracion_dias_aguinaldo
                            ' Example: factor 0.0411, DNOM 15, DPEND 0, extra day 1 and
                            ' SueldoDiario 300 give 0.0411 × 16 × 300 ≈ 197.26.
                            mCONCEPTOS.Item("30").Total = Configuracion_dias_aguinaldo * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + Bonohr_Configuracion) * mTRABAJADOR.SueldoDiario

                            If Exento > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = Exento
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - Exento
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured: first non-zero of Cap1 to Cap3, else 0; uncaptured, Total keeps what it already
    ''' held. The cap is 15 × the chosen base with no annual deduction: base 100 gives 1500, so
    ''' Total 2000 yields EX31 1500, PGR2 += 500, Exento 1500, Gravado 500.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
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
                        Dim ua As Double
                        Dim ub As Double
                        Dim Exento As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If .Item("31").Total > Exento Then
                            .Item("EX31").Total = Exento
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = Exento
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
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
    ''' Same shape as p_27B_AYUDA_GASOLINA_ for key 31A: Cap1 only when captured, Total untouched
    ''' otherwise, full amount added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0 : .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured: Cap1, else Cap2, else 0; uncaptured, Total is kept. Unlike the other fully taxed
    ''' concepts here, the amount is accumulated into PGR2, not PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0 : mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

#End Region
#Region "PAGO ACTIVO"


    ''' <summary>
    ''' Neither PGR1 nor PGR2 is updated. Captured values are taken as they are, first non-zero of
    ''' Cap1 to Cap3, and are not capped.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim dmax2smm, dmax2smm2, dDNOM, dLimit As Double
                ' Daily base is UMA_Diario when the concept's AplicaUma is exactly "SI", otherwise
                ' SalarioMinimoDf; the limit is that base times DNOM, e.g. 100 × 15 = 1500.
                dmax2smm = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                dmax2smm2 = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                dDNOM = mCONCEPTOS.Item("DNOM").Total
                dLimit = dmax2smm * dDNOM
                With mCONCEPTOS.Item("40")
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
                        ' For CategoriaFactor C the per-day factor Cp wins over the flat Cc; for
                        ' others the factor Sp wins over Sc, which is divided by 15 and multiplied
                        ' by days. Days are DVIG − DAUS: base 100, Sp 0.1, DVIG 15, DAUS 2 give
                        ' 130, while Sc 300 gives 300 / 15 × 13 = 260. If no parameter is
                        ' positive, Total keeps its prior value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = dmax2smm * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = dmax2smm * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        ' The cap applies only to calculated amounts; >= replaces a Total equal to
                        ' the limit with the same value.
                        If .Total >= dLimit Then .Total = dLimit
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
    ''' Captured: Cap1. Otherwise fixed amounts by company, branch and position prefix: company 001
    ''' with position starting 188 gets 300, 187 or 32 gets 200; company 005, branch 012, position
    ''' 188 gets 100. Any other worker keeps the Total already held, since it is not reset.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        Dim DESTA As Double
                        ' DAUS minus DIAST, floored at 0: 3 − 1 = 2 cancels the company 001 amount
                        ' below, while 1 − 3 becomes 0 and keeps it.
                        DESTA = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        DESTA = IIf(DESTA < 0, 0, DESTA)
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        ' Runs after the three assignments above, so a positive DESTA overrides
                        ' whichever of them applied.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If DESTA > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If
                    End If

                    ' Unlike p_40_PremioPuntualidad and p_41_PremioAsistencia, this premium is
                    ' accumulated into PGR1, in both the captured and calculated cases.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total

                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture, base, limit and DVIG − DAUS proration as p_40_PremioPuntualidad, using key 41
    ''' and the PremioAsistencia parameters, and also leaving PGR1 and PGR2 untouched. For non-C
    ''' workers the order differs: Sc divided by 15 and multiplied by days is tried before the Sp
    ''' factor.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ua As Double
        Try
            With mTRABAJADOR
                Dim dmax2smm, dmax2smm2, dDNOM, dLimit As Double
                dmax2smm = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                dmax2smm2 = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                dDNOM = mCONCEPTOS.Item("DNOM").Total
                dLimit = dmax2smm * dDNOM
                With mCONCEPTOS.Item("41")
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
                                .Total = dmax2smm * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = dmax2smm * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        ' Caps calculated amounts at base × DNOM; base 100 and DNOM 7 cut a
                        ' calculated 900 to 700.
                        If .Total >= dLimit Then .Total = dLimit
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
