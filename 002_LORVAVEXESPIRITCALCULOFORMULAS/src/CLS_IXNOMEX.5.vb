' Computes individual payroll perception concepts for one worker and period. Each method reads
' captured inputs (Capturado, Cap1 to Cap3) from a concept collection and writes Total, Exento and
' Gravado back to the same items. Several methods also add into the shared PGR1 or PGR2
' accumulator items, so each must run only once per calculation, or its amount is added twice.
' Aguinaldo and PTU split their total against a cap built from the minimum wage figures in
' gPARAMS02, and aguinaldo also subtracts what the annual collection holds in EX30. No method
' returns a value; an exception is shown in a message box and swallowed, leaving whatever had
' already been written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.MINETRA.LOGIC
Partial Public Class CLS_IXNOMEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total is cleared first, so an uncaptured concept contributes 0 and a captured one takes Cap1
    ''' as a ready amount; nothing is exempt.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCRIPCION: 27E UTILES ESCOLARES O PRESENTES
        Try

            With mCONCEPTOS

                'TOTAL
                .Item("27E").Total = 0

                'CALCULO
                If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1
                ' Added to PGR1 before Exento and Gravado are written, so an exception after this
                ' point leaves PGR1 increased while the split keeps its entry values.
                .Item("PGR1").Total += .Item("27E").Total

                'EXENTO
                .Item("27E").Exento = 0

                'GRAVADO
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-or-zero pattern as p_27E_UTILES_ESCOLARES_ for item 28: fully taxable and
    ''' summed into PGR1.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCRIPCION: 28 AYUDA DEFUNCION
        Try

            With mCONCEPTOS

                'TOTAL
                .Item("28").Total = 0

                'CALCULO
                If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1
                .Item("PGR1").Total += .Item("28").Total

                'EXENTO
                .Item("28").Exento = 0

                'GRAVADO
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes item 29, the same item p_29_OTRAS_PERCEPCIONES_ writes; each adds 29's Total into
    ''' PGR1, so if both run in one calculation PGR1 receives it twice.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCRIPCION: 29 BONO POR AYUDA DE UNIFORMES
        Try

            With mCONCEPTOS

                'TOTAL
                .Item("29").Total = 0

                'CALCULO
                If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1
                .Item("PGR1").Total += .Item("29").Total

                'EXENTO
                .Item("29").Exento = 0

                'GRAVADO
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-or-zero pattern for 29B, fully taxable and summed into PGR1.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCRIPCION: 29B BONO POR PRODUCTIVIDAD COMPAÑIAS EXTRANJERAS
        Try

            With mCONCEPTOS

                'TOTAL
                .Item("29B").Total = 0

                'CALCULO
                If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1
                .Item("PGR1").Total += .Item("29B").Total

                'EXENTO
                .Item("29B").Exento = 0

                'GRAVADO
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike p_29_BONO_, ignores Capturado and never clears Total. It takes the first nonzero of
    ''' Cap1, Cap2 and Cap3, so Cap1 0 and Cap2 500 gives 500. When all three are 0, Total keeps
    ''' whatever it held on entry.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCRIPCION:  29 OTRAS PERCEPCIONES
        Try

            With mCONCEPTOS

                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If


                ' The full Total goes into PGR1 because nothing of 29 is exempt.
                .Item("PGR1").Total += .Item("29").Total


                'EXENTO
                .Item("29").Exento = 0

                'GRAVADO
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable, so a derived class can replace this aguinaldo rule. A captured Cap1 counts days
    ''' and is multiplied by SueldoDiario, while Cap2 is a ready amount; uncaptured concepts still
    ''' use Cap1 as days. Only the part above the exemption cap goes to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'DESCRIPCION:  30 AGUINALDO
        'FORMULA: DNOM*30/365*SDI
        Try


            If mCONCEPTOS.Item("30").Capturado Then
                ' Example: Cap1 of 15 days with SueldoDiario 200 gives a total of 3000.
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

            ' Cap is 30 zone minimum wages less the year's EX30 accumulation. Example:
            ' SalarioMinimoZona 100 gives 3000; with 1000 already accumulated, 2000 is left.
            Dim tope As Double = gPARAMS02.SalarioMinimoZona * 30

            ' Both numbers are compared as text, so the cap becomes exactly 0 only when they
            ' format to the same string; otherwise the subtraction runs and may go negative.
            If CStr(tope) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                tope = 0
            Else
                tope -= mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' A spent or negative cap becomes 0.01 rather than 0, so one cent is still exempted
            ' whenever the total exceeds it. A total of 2500 gives Exento 0.01 and Gravado
            ' 2499.99.
            tope = IIf(tope <= 0, 0.01, tope)

            'EXENTO Y GRAVADO
            If mCONCEPTOS.Item("30").Total > tope Then
                'EXENTO
                mCONCEPTOS.Item("EX30").Total = tope
                ' With a cap of 2000 and a total of 2500, EX30 gets 2000 and PGR2 grows by 500.
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = tope
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            Else
                'EXENTO
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                ' The total fits under the cap, so EX30 equals the whole total and PGR2 grows by
                ' 0.
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is the aguinaldo amount itself. Otherwise the amount is prorated from a day
    ''' factor looked up by worker type and seniority. The cap is built as in p_30_AGUINALDO_ but
    ''' floored at 0 instead of 0.01, and EX30's Total is set to the exempt part.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'DESCRIPCION:  30 AGUINALDO NOMINA
        'FORMULA: (30.4*DNOM)*SDI

        Try

            With mCONCEPTOS
                Dim t As CLS_TRABAJADORc = mTRABAJADOR

                Dim tope As Double = gPARAMS02.SalarioMinimoZona
                Dim top As Double = tope * 30 - mANUALES.Item("EX30").AcumuladoAnual
                ' With the floor at 0, once the annual exemption is used up the whole total
                ' becomes Gravado.
                If top < 0 Then top = 0

                ' Days in the month of the period's start date; only a 31-day month can add the
                ' extra day below.
                Dim dd As Integer = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                'TOTAL
                If .Item("30").Capturado Then
                    'El concepto aguinaldo esta condicionado a aparecer despues del pago de noviembre pero antes del mes de retiro
                    .Item("30").Total = .Item("30").Cap1

                    'EXENTO Y GRAVADO
                    If top > .Item("30").Total Then

                        'EXENTO
                        .Item("30").Exento = .Item("30").Total

                        'GRAVADO
                        .Item("30").Gravado = 0

                    Else
                        'EXENTO
                        .Item("30").Exento = top

                        'GRAVADO
                        .Item("30").Gravado = .Item("30").Total - top
                    End If

                    ' Like p_30_AGUINALDO_, this cap subtracts the annual EX30 accumulation,
                    ' but it adds nothing to PGR2.
                    .Item("EX30").Total = .Item("30").Exento
                Else

                    'CALCULO SI ES MENSUAL Y DIAS DEL MES ES IGUAL A 31
                    'CALCULA 1 DIA DE PAGO Y MODIFICA LOS DIAS DEL MES
                    Dim aguinaldodia As Integer = 0

                    ' All five conditions must hold for the extra day: a 31-day month, a category
                    ' starting with "Q", a period flagged as month end, a worker type starting
                    ' with "C", and PagoConfianza set. `And` evaluates every operand, so the
                    ' category and worker type are read even when dd is not 31.
                    If dd = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(t.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        aguinaldodia = 1
                    End If

                    ' Completed years at the period end, plus 1. A hire late in one year with a
                    ' period ending early the next gives 0 + 1 = 1, so the first year of service
                    ' is seniority 1.
                    Dim antc As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    Dim factor As Double
                    Dim dias As Integer
                    Dim r() As DataRow

                    ' Filters the in-memory integration-types table by worker type and by
                    ' seniority compared as a quoted string. Single quotes in the worker type are
                    ' doubled so they stay part of the value in the filter expression.
                    r = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antc & "'")

                    ' With no matching row, factor and dias keep their default 0, so the computed
                    ' total and its exemption are 0.
                    If r.Length > 0 Then
                        dias = r(0).Item("dias_aguinaldo")
                        ' Example: 15 aguinaldo days gives a factor of 15/365, about 0.0411.
                        factor = dias / 365
                    End If

                    ' Cap1 is overwritten with the factor, so after this run it holds the rate,
                    ' not a captured value.
                    mCONCEPTOS.Item("30").Cap1 = factor

                    'TOTAL
                    mCONCEPTOS.Item("30").Total = factor * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + aguinaldodia) * mTRABAJADOR.SueldoDiario

                    'EXENTO Y GRAVADO
                    If top > .Item("30").Total Then

                        'EXENTO
                        .Item("30").Exento = .Item("30").Total

                        'GRAVADO
                        .Item("30").Gravado = 0

                    Else
                        'EXENTO
                        .Item("30").Exento = top

                        'GRAVADO
                        .Item("30").Gravado = .Item("30").Total - top
                    End If

                    ' Example: factor 15/365, DNOM 15, DPEND 0, one extra day and SueldoDiario 200
                    ' give about 131.51. With 200 of cap left, the whole amount is exempt and EX30
                    ' holds 131.51.
                    .Item("EX30").Total = .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured PTU takes the first nonzero of Cap1 to Cap3, or 0; an uncaptured one keeps the
    ''' Total it had on entry. The exemption limit is 15 times GetSalarioMinimo_ for this worker and
    ''' period and, unlike aguinaldo, is not reduced by any annual accumulation.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCRIPCION: 31 PTU PAGO
        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            Dim p As CLS_PERIODO = mPERIODO

            With mCONCEPTOS

                'TOTAL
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

                ' Example: a minimum wage of 100 gives a limit of 1500; a total of 2000 then sets
                ' EX31 and Exento to 1500 and adds 500 to PGR2.
                Dim lim As Double = GetSalarioMinimo_(t, p) * 15

                'EXENTO & GRAVADO
                If .Item("31").Total > lim Then
                    'EXENTO
                    .Item("EX31").Total = lim
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = lim

                    'GRAVADO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    'EXENTO
                    .Item("EX31").Total = .Item("31").Total
                    ' A total within the limit is fully exempt, so PGR2 grows by 0 here.
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total

                    'GRAVADO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is not reset before the capture test, so an uncaptured 31A keeps its entry Total. That
    ''' value is still treated as fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCRIPCION: 31A GRATIFICACION ESPECIAL
        Try

            With mCONCEPTOS

                'TOTAL
                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1
                .Item("PGR1").Total += .Item("31A").Total

                'EXENTO
                .Item("31A").Exento = 0

                'GRAVADO
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 32B uses Cap1 when nonzero, else Cap2, else 0; an uncaptured one keeps its entry
    ''' Total. Nothing is exempt, and the whole amount goes to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCRIPCION: GRATIFICACION DE RETIRO PROLONGADA
        Try

            With mCONCEPTOS
                'TOTAL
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

                'EXENTO
                mCONCEPTOS.Item("32B").Exento = 0

                'GRAVADO
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured values win. Otherwise the amount comes from gPARAMS02 rates chosen by whether
    ''' CategoriaFactor is "C", then capped. Only item 40 is written; nothing is added to PGR1 or
    ''' PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim t As CLS_TRABAJADORc = mTRABAJADOR

                'CONSTANTES
                Dim DF As Double = gPARAMS02.SalarioMinimoDf
                Dim ZA As Double = gPARAMS02.SalarioMinimoZona

                Dim FSMG As Double = mCONCEPTOS("DNOM").Total
                ' The cap is SalarioMinimoDf times the DNOM total; for example, 100 × 15 days
                ' gives 1500. Only computed amounts are capped, never captured ones.
                Dim TOPE As Double = DF * FSMG

                With mCONCEPTOS

                    With .Item("40")

                        'TOTAL SI HAY ANUALES
                        If .Capturado Then

                            ' The first nonzero of Cap1, Cap2 and Cap3 wins; all zero gives 0.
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

                            'SI ES DE CONFIANZA
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                                ' The per-day rate takes precedence over the fixed amount: DF × Cp
                                ' × (DVIG − DAUS), e.g. 100 × 0.1 × (15 − 1) = 140. If neither Cp
                                ' nor Cc is positive, Total is not assigned and keeps its entry
                                ' value.
                                If gPARAMS02.PremioPuntualidadCp > 0 Then
                                    .Total = DF * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                    .Total = gPARAMS02.PremioPuntualidadCc
                                End If

                            Else

                                ' For other categories the Sp rate works like Cp. Failing that, Sc
                                ' is divided by 15 and multiplied by DVIG − DAUS, e.g. 300 / 15 ×
                                ' 14 = 280.
                                If gPARAMS02.PremioPuntualidadSp > 0 Then
                                    .Total = DF * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                    .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                End If
                            End If

                            'LIMITE DE TOPE
                            If .Total >= TOPE Then .Total = TOPE
                        End If

                        'EXENTO
                        .Exento = 0

                        'GRAVADO
                        .Gravado = .Total - .Exento
                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 40B uses Cap1. Otherwise it gets a fixed amount by company, branch and position
    ''' prefix, and later matching checks overwrite earlier ones. If no rule matches, Total keeps
    ''' its entry value. The result is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DESCRIPCION: 40B PREMIO PUNTUALIDAD A SECRETARIAS DE DESPACHO
        Try
            With mCONCEPTOS
                Dim t As CLS_TRABAJADORc = mTRABAJADOR

                'TOTAL
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' DAUS minus DIAST, floored at 0; any positive remainder cancels the company
                    ' 001 amounts below. Example: DAUS 2 and DIAST 1 give fd 1.
                    Dim fd As Double = .Item("DAUS").Total - .Item("DIAST").Total
                    fd = IIf(fd < 0, 0, fd)

                    'Si es compañia 001, puesto 188
                    If t.ClaveCompania.Trim = "001" And Mid(t.ClavePuesto.Trim(), 1, 3) = "188" Then
                        ' Mid(...,1,3) takes the first three characters of the trimmed position
                        ' key, so any key beginning with 188 matches.
                        .Item("40B").Total = 300
                    End If

                    'Si es compañia 001, puesto 187
                    If t.ClaveCompania.Trim = "001" And Mid(t.ClavePuesto.Trim(), 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If

                    'Si es compañia 001, secretarias 32
                    If t.ClaveCompania.Trim = "001" And Mid(t.ClavePuesto.Trim(), 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    'Si es compañia 001, puesto 188, secretarias 32 o 187 pero falto días o retardo, condicionada a trabajadores sindicalizados
                    If t.ClaveCompania.Trim = "001" And (Mid(t.ClavePuesto.Trim(), 1, 3) = "188" Or _
                        Mid(t.ClavePuesto.Trim(), 1, 2) = "32" Or Mid(t.ClavePuesto.Trim(), 1, 3) = "187") Then
                        ' Runs after the three amount rules, so it zeroes whichever 300 or 200 was
                        ' set. The company 005 amount set afterwards is not affected.
                        If fd > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If

                    'Si es compañia 005, sucursal 012, puesto 188
                    If t.ClaveCompania.Trim = "005" And t.ClaveSucursal.Trim = "012" And Mid(t.ClavePuesto.Trim(), 1, 3) = "188" Then
                        ' Assigned last, so it stands for company 005, branch 012 and position 188
                        ' whatever fd is. `And` reads ClaveSucursal even for other companies.
                        .Item("40B").Total = 100
                    End If
                End If


                .Item("PGR1").Total += .Item("40B").Total

                'EXENTO
                .Item("40B").Exento = 0

                'GRAVADO
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_40_PremioPuntualidad on item 41, with the same capture, cap and PGR rules. For
    ''' non-"C" categories, however, the Sc fixed amount is checked before the Sp rate, the reverse
    ''' of the punctuality order.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim t As CLS_TRABAJADORc = mTRABAJADOR

                'CONSTANTES
                Dim DF As Double = gPARAMS02.SalarioMinimoDf
                Dim ZA As Double = gPARAMS02.SalarioMinimoZona


                Dim FSMG As Double = mCONCEPTOS("DNOM").Total
                ' Same cap as the punctuality premium: DF times the DNOM days, applied to computed
                ' amounts only.
                Dim TOPE As Double = DF * FSMG

                With mCONCEPTOS
                    With .Item("41")

                        'TOTAL SI HAY ANUALES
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


                                ' The Cp rate comes before the Cc fixed amount; if neither is
                                ' positive, Total keeps its entry value.
                                If gPARAMS02.PremioAsistenciaCp > 0 Then
                                    .Total = DF * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                    .Total = gPARAMS02.PremioAsistenciaCc
                                End If


                            Else
                                ' Example: Sc 300 with DVIG 15 and DAUS 0 gives 300 / 15 × 15 =
                                ' 300. The Sp rate is tried only when Sc is not positive.
                                If gPARAMS02.PremioAsistenciaSc > 0 Then
                                    .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                    .Total = DF * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                                End If
                            End If

                            'LIMITE DE TOPE
                            If .Total >= TOPE Then .Total = TOPE

                        End If

                        'EXENTO
                        .Exento = 0

                        'GRAVADO
                        .Gravado = .Total - .Exento
                    End With
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function


End Class
