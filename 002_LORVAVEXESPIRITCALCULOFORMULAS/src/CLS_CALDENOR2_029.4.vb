' Payroll concept formulas: each function takes one concept from a collection keyed by code
' strings ("27B", "30", "40" and so on), fills its Total from the captured inputs Cap1 to Cap3 or
' from a formula, and splits Total into Exento and Gravado. Most functions also add the taxable
' part to a running accumulator: "PGR1" for ordinary items, and "PGR2" for aguinaldo, profit
' sharing and retirement gratifications. These accumulators are only ever added to here, so
' calling a function twice for the same worker counts its amount twice. Exemption limits and
' premium rates come from gPARAMS02, using either UMA_Diario or SalarioMinimoDf depending on the
' concept. Day counters such as "DNOM", "DPEND", "DVIG", "DAUS" and "DIAST" are read but never set
' here, so they must be computed before the functions that use them. Any exception is shown in a
' message box and the function still returns Nothing, which can leave a concept partly updated.
Imports System.Windows.Forms
Imports Procesos.CN.Archivos

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.FUNCIONES

Partial Public Class CLS_CALDENOR2_029 : Implements I_FORMULARIO


    ''' <summary>
    ''' A fully taxable item, taken from Cap1 when it is captured. Total is not cleared first, so
    ''' when Capturado is false, whatever Total already holds is what gets added to PGR1.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' The whole amount goes into PGR1 because Exento is set to zero just below.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0.00
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Follows the same pattern as 27B, except that Total is zeroed first. An uncaptured concept
    ''' therefore adds 0 to PGR1 instead of a leftover value.
    ''' </summary>
    Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cTrab As CLS_TRABAJADORc
        Dim cPer As CLS_PERIODO
        Try
            With mCONCEPTOS
                cPer = mPERIODO
                .Item("27D").Total = 0.0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0.00
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same flow as 27D for concept "27E": zero Total, take Cap1 if captured, add all of it to
    ''' PGR1, with no exemption.
    ''' </summary>
    Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cPer As CLS_PERIODO = mPERIODO
                .Item("27E").Total = 0.0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0.00
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same zero-then-Cap1 flow for concept "28", fully taxable and added to PGR1.
    ''' </summary>
    Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cPer As CLS_PERIODO = mPERIODO
                .Item("28").Total = 0.0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0.00
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Handles concept "29" using only Cap1. p_29_OTRAS_PERCEPCIONES_ works on the same "29" entry,
    ''' so running both for one worker adds its Total to PGR1 twice.
    ''' </summary>
    Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cPer As CLS_PERIODO = mPERIODO
                .Item("29").Total = 0.0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0.00
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_29_BONO_ : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same zero-then-Cap1 flow for "29B", fully taxable and added to PGR1.
    ''' </summary>
    Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cPer As CLS_PERIODO = mPERIODO
                .Item("29B").Total = 0.0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0.00
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Takes the first non-zero value of Cap1, Cap2 and Cap3 for "29", whatever Capturado says. If
    ''' all three are zero, Total keeps its current value instead of being zeroed. Example: Cap1 0,
    ''' Cap2 250 and Cap3 90 give a Total of 250.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                .Item("29").Exento = 0.00
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Aguinaldo with an annual exemption. When captured, Cap1 is read as days multiplied by
    ''' SueldoDiario and Cap2 as a direct amount; when not captured, Cap1 is also read as days. The
    ''' exempt ceiling is 30 daily UMAs or minimum wages, minus the amount "EX30" in mANUALES has
    ''' already accumulated this year.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mLim As Double
        Try
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0.0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * CType(mTRABAJADOR, CLS_TRABAJADORc).SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0.0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0.0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * CType(mTRABAJADOR, CLS_TRABAJADORc).SueldoDiario
            End If
            ' Exento_UMA picks the base. Example: UMA_Diario 100 gives a ceiling of 3000 before
            ' prior exempt amounts are deducted.
            mLim = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Values whose text forms match count as equal and leave 0, so a ceiling that matches
            ' the accumulated amount only to printed precision still counts as used up. Otherwise
            ' the prior exempt amount is subtracted.
            If CStr(mLim) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then mLim = 0.00 Else mLim -= mANUALES.Item("EX30").AcumuladoAnual
            ' Clamps the limit to zero once prior exemptions pass the ceiling, so Exento can never
            ' be negative.
            mLim = IIf(mLim <= 0, 0, mLim)
            With mCONCEPTOS
                ' Example: a ceiling of 3000 with 1000 already exempt leaves mLim at 2000. A Total
                ' of 2500 then gives EX30 2000, Exento 2000 and Gravado 500, and PGR2 grows by
                ' 500.
                If .Item("30").Total > mLim Then
                    .Item("EX30").Total = mLim
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mLim
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' When Total fits under the remaining ceiling, all of it is exempt, so PGR2
                    ' receives 0.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Aguinaldo accrued for each payroll period. The exemption is a flat 30 times the daily UMA or
    ''' minimum wage, with nothing deducted for earlier exempt amounts in the year. Unlike
    ''' p_30_AGUINALDO_, nothing is added to PGR2; the split is recorded only in Exento, Gravado and
    ''' "EX30".
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim cPer As CLS_PERIODO = mPERIODO
                Dim mLim As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mLimgral As Double = mLim * 30
                ' Number of days in the month in which the period starts; it is used only to
                ' detect 31-day months below.
                Dim mDiasMes As Integer = Date.DaysInMonth(Year(cPer.FechaInicial), Month(cPer.FechaInicial))

                ' When captured, Cap1 is the amount itself rather than a day count as in
                ' p_30_AGUINALDO_. Exento is then the smaller of Total and the 30-day ceiling.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    If mLimgral > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0.00
                    Else
                        .Item("30").Exento = mLimgral
                        .Item("30").Gravado = .Item("30").Total - mLimgral
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim cc_Cuarto As Integer = 0
                    ' Adds one extra day when all five conditions hold: the month has 31 days, the
                    ' period category starts with "Q", the period closes the month, the worker
                    ' type starts with "C", and PagoConfianza is on.
                    If mDiasMes = 31 And Mid(cPer.Categoria, 1, 1) = "Q" And cPer.IsMesFin And Mid(cTrab.TipoTrabajador.Trim(), 1, 1) = "C" _
                    And gPARAMS02.PagoConfianza Then
                        cc_Cuarto = 1
                    End If
                    Dim mAñosAntiguedad As Integer
                    Dim rowsR() As DataRow
                    Dim Factor As Integer
                    Dim Dias_Aguinaldo As Double

                    ' Completed years plus one. Someone hired in December with the period ending
                    ' the next January gets 0 + 1 = 1.
                    mAñosAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Looks up the aguinaldo days for the worker type and seniority row. Single
                    ' quotes in the type are doubled so that the DataTable filter string stays
                    ' valid.
                    rowsR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" & mAñosAntiguedad & "'")
                    ' With no matching row, Factor and Dias_Aguinaldo stay 0, so Total becomes 0
                    ' and everything is exempt.
                    If rowsR.Length > 0 Then
                        ' The field is converted to Integer, so a fractional day count would be
                        ' rounded to a whole number.
                        Factor = rowsR(0).Item("dias_aguinaldo")
                        ' Turns yearly aguinaldo days into days earned per day worked. Example: 15
                        ' days gives 15/365, about 0.0411.
                        Dias_Aguinaldo = Factor / 365
                    End If

                    ' Cap1 is overwritten with the daily fraction, so after this call it no longer
                    ' holds a captured value.
                    .Item("30").Cap1 = Dias_Aguinaldo
                    ' Example: a fraction of 0.0411, DNOM 15, DPEND 0, one extra day and
                    ' SueldoDiario 500 give 0.0411 × 16 × 500, about 328.77.
                    .Item("30").Total = Dias_Aguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + cc_Cuarto) * cTrab.SueldoDiario
                    ' The comparison is strict. When Total equals the ceiling, the Else branch
                    ' still gives Exento equal to Total and Gravado 0.
                    If mLimgral > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0.00
                    Else
                        .Item("30").Exento = mLimgral
                        .Item("30").Gravado = .Item("30").Total - mLimgral
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Profit-sharing payment. When captured, Total is the first non-zero Cap value, or 0 if there
    ''' is none; when not captured, Total keeps its current value. Each call exempts up to 15 daily
    ''' UMAs or minimum wages, with no annual accumulation.
    ''' </summary>
    Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cTrab As CLS_TRABAJADORc = mTRABAJADOR
        Dim cPer As CLS_PERIODO = mPERIODO
        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mLim As Double
        Try
            If cc.Item("31").Capturado Then
                If cc.Item("31").Cap1 <> 0.0 Then
                    cc.Item("31").Total = cc.Item("31").Cap1
                ElseIf cc.Item("31").Cap2 <> 0.0 Then
                    cc.Item("31").Total = cc.Item("31").Cap2
                ElseIf cc.Item("31").Cap3 <> 0.0 Then
                    cc.Item("31").Total = cc.Item("31").Cap3
                Else
                    cc.Item("31").Total = 0.0
                End If
            End If
            mLim = IIf(cc.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            With cc
                ' Example: UMA 100 makes mLim 1500. A Total of 2000 then gives EX31 1500 and
                ' Gravado 500, and PGR2 grows by 500.
                If .Item("31").Total > mLim Then
                    .Item("EX31").Total = mLim
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = mLim
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' Totals at or under the limit are fully exempt and add 0 to PGR2.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ' 31A GRATIFICACION ESPECIAL
    Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fully taxable, like 27B. Total is not reset, so an uncaptured entry passes its existing
        ' Total into PGR1.
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0.00
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ' 32B GRATIFICACION RETIRO
    Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Retirement gratification: when captured, Total is the first non-zero value of Cap1 or
        ' Cap2. The full amount is taxable and goes into PGR2 rather than PGR1.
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
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Punctuality premium, fully taxable and not added to either accumulator. Captured values are
    ''' used as entered, while computed values are capped at mUMA times the nominal days in "DNOM".
    ''' </summary>
    Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim mUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mTope As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDiasNominales As Double = mCONCEPTOS.Item("DNOM").Total
                ' Example: UMA 100 and DNOM 15 give a cap of 1500.
                Dim mTopeConcepto As Double = mUMA * mDiasNominales
                With mCONCEPTOS.Item("40")
                    ' Captured amounts skip the cap applied in the Else branch.
                    If .Capturado Then
                        If (.Cap1) <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0.0
                        End If
                    Else
                        ' Category "C" uses a per-day rate Cp times mUMA and falls back to a fixed
                        ' period amount Cc. Other categories use Sp the same way and fall back to
                        ' Sc spread over 15 days. If no parameter is positive, Total keeps its
                        ' previous value.
                        If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                ' Days paid are DVIG minus DAUS. Example: mUMA 100, a rate of 0.1,
                                ' 15 vigent days and 2 absences give 100 × 0.1 × 13 = 130.
                                .Total = mUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else ' PERSONAL SINDICALIZADO 
                            If gPARAMS02.PremioPuntualidadSp > 0 Then ' BASE COTIZACION 
                                .Total = mUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then ' POR DESGRACIA EL CLIENTE LO PEDIO POR QUINCENA.......
                                ' Example: an Sc of 300 becomes 20 per day, so 13 days pay 260.
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        ' The cap also applies to the fixed Cc amount and to a Total left over
                        ' from before.
                        If .Total >= mTopeConcepto Then
                            'se restringe a los dias nominales del periodo (VERIFICADO CON EL CLIENTE)
                            .Total = mTopeConcepto
                        End If
                    End If
                    .Exento = 0.0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Fixed bonus chosen by job key when not captured; a captured Cap1 is used as it stands.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) '1= FALTAS
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absences net of "DIAST", floored at 0. Any positive remainder cancels the
                    ' bonus for the listed keys.
                    Dim mFaltas As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                    mFaltas = IIf(mFaltas < 0, 0, mFaltas)
                    ' The checks run in order, and a later match overwrites an earlier one; keys
                    ' that match none leave Total as it was. Example: "018332" matches no prefix
                    ' ("018", "01") and gets 400 only from its exact-key check.
                    With mTRABAJADOR
                        'BASE DE COTIZACION
                        If Mid(.ClavePuesto.Trim, 1, 3) = "188" Then mCONCEPTOS.Item("40B").Total = 325
                        If Mid(.ClavePuesto.Trim, 1, 3) = "187" Then mCONCEPTOS.Item("40B").Total = 325
                        'COMPENSACION
                        If Mid(.ClavePuesto.Trim, 1, 2) = "32" Then mCONCEPTOS.Item("40B").Total = 400
                        If .ClavePuesto.Trim = "018332" Then mCONCEPTOS.Item("40B").Total = 400
                        If .ClavePuesto.Trim = "0122187" Then mCONCEPTOS.Item("40B").Total = 325
                        ' Uses the same key set as the amounts above, so losing the bonus for
                        ' absences applies only to keys that received an amount here.
                        If Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187" _
                        Or .ClavePuesto.Trim = "018332" Or .ClavePuesto.Trim = "0122187" Then
                            If mFaltas > 0 Then mCONCEPTOS.Item("40B").Total = 0.00
                        End If
                    End With
                End If
                .Item("40B").Exento = 0.00
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch Ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & Ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Attendance premium built like p_40_PremioPuntualidad using the "41" parameters. The one
    ''' difference is that for categories other than "C", the per-period Sc rate is checked before
    ''' the per-day Sp rate.
    ''' </summary>
    Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION,
    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim mUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mTope As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDiasNominales As Double = mCONCEPTOS.Item("DNOM").Total
                Dim mTopeConcepto As Double = mUMA * mDiasNominales
                With mCONCEPTOS.Item("41")
                    If .Capturado Then
                        If (.Cap1) <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0.0
                        End If
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = mUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else ' PERSONAL SINDICALIZADO 
                            ' The order is reversed from p_40, so when both Sc and Sp are
                            ' positive, Sc wins here. Example: Sc 300 with 13 days paid gives 260.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then ' POR DESGRACIA EL CLIENTE LO PEDIO POR QUINCENA.......
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then ' BASE COTIZACION 
                                .Total = mUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        ' Same cap of mUMA × DNOM as in p_40; captured amounts are not capped.
                        If .Total >= mTopeConcepto Then
                            'se restringe a los dias nominales del periodo (VERIFICADO CON EL CLIENTE)
                            .Total = mTopeConcepto
                        End If
                    End If
                    .Exento = 0.0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & Ex.Message)
        End Try
        Return Nothing
    End Function

End Class
