' Computes payroll deduction concepts. Each method reads one or two concepts from the mCONCEPTOS
' collection by string key, works out their amount and writes it into that concept's Total, and in
' some cases into Saldo, Cap1 to Cap3, Exento or Gravado. Amounts entered by hand take priority
' over computed ones: when a concept is marked Capturado, its first nonzero captured value becomes
' the Total, and some methods look only at Cap1. Computed amounts come from the worker, the
' period, outstanding balances in mSALDOS, accumulations in mANUALES and the global gPARAMS02
' parameters. The concept collection is shared state, so call order matters: concept 66 reads 65's
' Total, 67 reads 42 and 61 reads PERC, and each of those must be filled first. Each method shows
' any exception in a message box and assigns no return value, so a failure leaves the concepts
' only partly written and the caller gets Nothing.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports MINETRA.ADO


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO
#Region " Formularios "

    ''' <summary>
    ''' Sets concept 57. A captured value is used if present; otherwise the concept is rebuilt from
    ''' every balance row whose ClaveConcepto is "57", taking this period's installment from each
    ''' row without going past what is still owed.
    ''' </summary>
    Public Overridable Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS

                ' Capture priority is Cap1, then Cap2, then Cap3. If all three are zero, Total
                ' keeps whatever value it already had.
                If .Item("57").Capturado = True Then
                    If .Item("57").Cap1 <> 0 Then
                        .Item("57").Total = .Item("57").Cap1
                    ElseIf .Item("57").Cap2 <> 0 Then
                        .Item("57").Total = .Item("57").Cap2
                    ElseIf .Item("57").Cap3 <> 0 Then
                        .Item("57").Total = .Item("57").Cap3
                    End If
                Else
                    ' Total starts at zero because the loop below adds to it. With no matching
                    ' balance rows, or with mSALDOS set to Nothing, the deduction stays 0.
                    .Item("57").Total = 0
                    If Not mSALDOS Is Nothing Then
                        For Each mSALDO As CLS_SALDOS In mSALDOS
                            If mSALDO.ClaveConcepto = "57" Then
                                ' Worked example: with Saldo 1000 and Descuento 300, mTOT is 700,
                                ' so 300 is deducted and 700 remains. With Saldo 200 and Descuento
                                ' 300, mTOT is -100, so only the 200 owed is deducted and the
                                ' remainder becomes 0. When mTOT is exactly 0, Saldo is deducted,
                                ' which equals Descuento.
                                Dim mTOT As Double = mSALDO.Saldo - mSALDO.Descuento
                                .Item("57").Total += IIf(mTOT > 0, mSALDO.Descuento, mSALDO.Saldo)
                                .Item("57").Saldo = IIf(mTOT > 0, mTOT, 0)
                                ' If several rows match, Total and Cap2 hold the running sum over
                                ' all of them. Saldo, Cap1 and Cap3 are overwritten on each pass,
                                ' so they reflect only the last matching row.
                                .Item("57").Cap1 = mSALDO.MontoTotal
                                .Item("57").Cap2 = .Item("57").Total
                                .Item("57").Cap3 = .Item("57").Saldo
                            End If
                        Next
                    End If
                End If
            End With

        Catch ex As Exception
            ' Execution continues after the message, so the rest of the payroll run uses whatever
            ' values were written before the failure.
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same rules as the concept 57 method, applied to concept 60 and the balance rows
    ''' keyed "60". See the worked example in the 57 method.
    ''' </summary>
    Public Overridable Function d_60_PRESTAMO_FA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado = True Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    End If
                Else
                    .Item("60").Total = 0
                    If Not mSALDOS Is Nothing Then
                        For Each mSALDO As CLS_SALDOS In mSALDOS
                            If mSALDO.ClaveConcepto = "60" Then
                                Dim mTOT As Double = mSALDO.Saldo - mSALDO.Descuento
                                .Item("60").Total += IIf(mTOT > 0, mSALDO.Descuento, mSALDO.Saldo)
                                .Item("60").Saldo = IIf(mTOT > 0, mTOT, 0)
                                .Item("60").Cap1 = mSALDO.MontoTotal
                                .Item("60").Cap2 = .Item("60").Total
                                .Item("60").Cap3 = .Item("60").Saldo
                            End If
                        Next
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60_PRESTAMO_FA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets concept 61. A captured value takes priority. Otherwise the amount depends on the
    ''' worker's type and on the PERC concept being positive.
    ''' </summary>
    Public Overridable Function d_61_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("61").Capturado = True Then
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    End If
                Else
                    ' When PERC's Total is zero or negative, this branch does nothing, so concept
                    ' 61 keeps its previous Total. PERC must already be computed before this
                    ' method runs.
                    If mCONCEPTOS("PERC").Total > 0 Then
                        ' The type code is trimmed before it is compared. Only "SA" and "SB"
                        ' receive the gPARAMS02.SeguroVidaSindicato amount; every other type gets
                        ' 0.
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            .Item("61").Total = gPARAMS02.SeguroVidaSindicato
                        Else
                            .Item("61").Total = 0
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 62 only when it is captured: Total is Cap1, or 0 if Cap1 is zero. Cap2 and Cap3
    ''' are ignored. An uncaptured concept is left as it was. mSALDOS and mANUALES are not read.
    ''' </summary>
    Function d_62_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("62").Capturado = True Then
                If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                    mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1

                Else
                    mCONCEPTOS.Item("62").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_62_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept "63", not a concept named after the method. Only Cap1 of a captured entry is
    ''' used, and an uncaptured concept is left untouched.
    ''' </summary>
    Function d_64A_PTMO_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("63").Capturado = True Then
                    If .Item("63").Cap1 <> 0 Then
                        .Item("63").Total = .Item("63").Cap1

                    Else
                        .Item("63").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PTMO_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the concept 65 discount. First it finds a day count, Tope, and then applies one of
    ''' three formulas chosen by the worker's TipoCredito. The annual accumulation is always copied
    ''' into Saldo.
    ''' </summary>
    Public Function d_65_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only the innermost With applies to the dotted calls, so every .Item below reads from
            ' mCONCEPTOS. The worker and the period are always named explicitly.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Each Total is stored as an Integer. Under Option Strict Off, a
                        ' fractional day count is rounded to a whole number here.
                        Dim INCAP As Integer = .Item("DVIG").Total
                        Dim RIESGO As Integer = .Item("DVAC").Total
                        Dim AUSENCIA As Integer = .Item("DAUS").Total
                        Dim INCAPACI As Integer = .Item("DICG").Total + .Item("DIPE").Total
                        Dim PEN_ALIM As Integer = .Item("DPEND").Total
                        Dim NOREINTE As Integer = .Item("DINCAP").Total
                        Dim DESCUENTOMES As Integer = .Item("DIASM").Total
                        Dim DESCUENTOTRI As Integer = .Item("DIAST").Total

                        ' By default, Tope is the sum of the eight day concepts read above.
                        Dim Tope As Integer = INCAP + RIESGO + PEN_ALIM + INCAPACI + AUSENCIA + NOREINTE + DESCUENTOMES + DESCUENTOTRI

                        ' If the credit started after the period began, the summed days are
                        ' discarded. Tope then counts calendar days, inclusive, from the credit
                        ' start to the period end, or to the termination date if the worker left
                        ' during the period.
                        If mTRABAJADOR.FechaIniciaCredito > mPERIODO.FechaInicial Then
                            ' Worked example: a credit starting on the 10th in a period ending on
                            ' the 15th gives 15 - 10 + 1 = 6 days. A start date after the end date
                            ' gives a negative count, which the next lines clamp to 0.
                            Tope = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mPERIODO.FechaFinal) + 1
                            If mTRABAJADOR.BajaEnPeriodo Then Tope = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mTRABAJADOR.FechaBaja) + 1
                            If Tope < 0 Then Tope = 0
                        End If

                        ' A captured entry only looks at Cap1, and it overrides all three
                        ' formulas.
                        If .Item("65").Capturado = True Then
                            If .Item("65").Cap1 <> 0 Then
                                .Item("65").Total = .Item("65").Cap1
                            Else
                                .Item("65").Total = 0
                            End If
                        Else
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                ' Types 1 and 4 apply ValorCredito as a percentage of the daily
                                ' integrated salary. Example: ValorCredito 20, SueldoIntegrado 500
                                ' and Tope 15 give 20 × 500 × 15 / 100 = 1500.
                                .Item("65").Total = ((mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * Tope)) / 100)
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' Type 2 prorates a monthly amount by days, which is the same as
                                ' ValorCredito × Tope / days in the month. Example: 3000 over a
                                ' 30-day month with Tope 15 gives 3000 / (30 / 15) = 1500. The
                                ' month is taken from the period's start date.
                                .Item("65").Total = (mTRABAJADOR.ValorCredito) / (DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) / Tope)
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' Workers marked "SI" use the daily UMA value; all others use
                                ' SalarioMinimoDf as the base.
                                Dim Uma As Double = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Example: a base of 100, ValorCredito 30, a 30-day month and Tope
                                ' 15 give 100 × 30 / 30 × 15 = 1500. For a TipoCredito other than
                                ' 1 to 4, Total is left unchanged.
                                .Item("65").Total = (Uma * mTRABAJADOR.ValorCredito) / DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) * Tope
                                .Item("65").Cap3 = mTRABAJADOR.ValorCredito

                            End If


                        End If
                        ' This runs on every path, captured or not, so Saldo always ends up
                        ' holding the annual accumulation from mANUALES.
                        .Item("65").Saldo = mANUALES.Item("65").AcumuladoAnual

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_CreditoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 66 only for workers who have a nonzero concept 65 discount, so the concept 65
    ''' method must run first. The discount is the gPARAMS02.PolizaSeguroInfonavit premium, less
    ''' whatever has already accumulated in the current bimonth.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mPERIODO


                    With mANUALES
                        With mCONCEPTOS

                            ' Any worker whose 65 Total is zero gets 66 set to 0, even when a 66
                            ' amount was captured.
                            If .Item("65").Total <> 0 Then

                                'Segun entendi, es en base a los bimestres de infonavit no a los que nomina maneja
                                If .Item("66").Capturado = True Then
                                    If .Item("66").Cap1 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap1
                                    ElseIf .Item("66").Cap2 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap2
                                    ElseIf .Item("66").Cap3 <> 0 Then
                                        .Item("66").Total = .Item("66").Cap3
                                    Else
                                        ' This branch is reached only when Cap1, Cap2 and Cap3 are
                                        ' all zero, so it sets Total to 0.
                                        .Item("66").Total = .Item("66").Cap1

                                    End If
                                ElseIf mPERIODO.IsBimestreInicio Then
                                    ' At the start of a bimonth, the full premium is charged
                                    ' without looking at the accumulation.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                Else
                                    ' Later periods charge only what is still missing from the
                                    ' bimonth. Example: a premium of 15 with 10 already
                                    ' accumulated gives 5. With nothing accumulated, the full 15
                                    ' is charged.
                                    If mANUALES.Item("66").AcumuladoBimestral = 0 Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    End If

                                End If

                            Else
                                .Item("66").Total = 0
                            End If

                        End With
                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_66_MANTENIMIENTO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 66A from the first nonzero of Cap1 to Cap3, without checking Capturado. If all
    ''' three are zero, Total is unchanged. Other methods here also write 66A, so whichever the
    ''' caller runs last decides the final value.
    ''' </summary>
    Function d_66A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the pair 67 and 67A, which normally both mirror concept 42's Total, so concept 42 must
    ''' be computed first. Their running Saldo is updated only when neither concept is captured.
    ''' </summary>
    Public Function d_67_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured 67 with a zero Cap1 changes nothing. It does not fall through to the
                ' 67A check or to the default branch.
                If .Item("67").Capturado = True Then
                    If .Item("67").Cap1 <> 0 Then
                        .Item("67").Total = .Item("67").Cap1
                        .Item("67A").Total = .Item("67").Cap1

                    End If
                ElseIf .Item("67A").Capturado = True Then
                    If .Item("67A").Cap1 <> 0 Then
                        ' When only 67A is captured, 67 still follows concept 42 and only 67A
                        ' takes the captured amount.
                        .Item("67").Total = .Item("42").Total
                        .Item("67A").Total = .Item("67A").Cap1

                    End If
                Else
                    .Item("67").Total = .Item("42").Total
                    .Item("67A").Total = .Item("42").Total

                    ' Only the annual entry for 67 is tested for Nothing; 67A's annual entry is
                    ' read without a check. Example: an annual accumulation of 1200 plus this
                    ' period's 100 gives a Saldo of 1300.
                    If Not mANUALES.Item("67") Is Nothing Then
                        .Item("67").Saldo = mANUALES.Item("67").AcumuladoAnual + .Item("67").Total
                        .Item("67A").Saldo = mANUALES.Item("67A").AcumuladoAnual + .Item("67A").Total
                    Else
                        .Item("67").Saldo = .Item("67").Total
                        .Item("67A").Saldo = .Item("67A").Total
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 65A from the first nonzero captured value, or 0 if all are zero. An uncaptured
    ''' concept keeps its Total.
    ''' </summary>
    Public Function d_65A_TarjetaSalud(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("65A")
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
                Else

                End If
                ' Whether or not the concept is captured, the exempt and taxable parts are both
                ' cleared.
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_TarjetaSalud : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rules as 65A, applied to concept 65B: the first nonzero captured value or
    ''' 0, with Exento and Gravado always reset to 0.
    ''' </summary>
    Public Function d_65B_AnticipoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("65B")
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
                Else

                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_AnticipoNomina : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rules as 65A, applied to concept 66A. Because it resets Exento and Gravado,
    ''' its effect differs from the other methods that also set 66A.
    ''' </summary>
    Public Function d_66A_Uniformes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("66A")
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
                Else

                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_66A_Uniformes : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 65D from the first nonzero of Cap1, Cap2 and Cap3, whether or not it is marked
    ''' Capturado. If all three are zero, Total is left unchanged.
    ''' </summary>
    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Follows the same uncaptured-capable priority rule as 65D, applied to concept 65E.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rule as 65D, applied to concept 65H: the first nonzero Cap wins, and
    ''' otherwise Total is unchanged.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 65I only when it is captured: Total is Cap1, or 0 if Cap1 is zero. mSALDOS is
    ''' accepted but not read.
    ''' </summary>
    Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("65I").Capturado = True Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1

                    Else
                        .Item("65I").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rule as 65I, applied to concept 65J: only a captured Cap1 counts, and
    ''' mSALDOS is not read.
    ''' </summary>
    Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("65J").Capturado = True Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1

                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 66 from a captured Cap1, or 0 if Cap1 is zero, and leaves an uncaptured 66
    ''' alone. The seguro vivienda method also writes 66, so the caller's order decides which value
    ''' remains.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("66").Capturado = True Then
                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                Else
                    mCONCEPTOS.Item("66").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 66A from the first nonzero Cap without checking Capturado, keeping the prior
    ''' Total when all three are zero. It shares its key with the other 66A methods.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rule as 65D, applied to concept 66B: the first nonzero of Cap1 to Cap3, or
    ''' the previous Total if all are zero.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try


    End Function
#End Region

End Class
End Namespace
