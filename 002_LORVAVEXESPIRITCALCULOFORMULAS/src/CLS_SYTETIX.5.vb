' Computes the payroll deduction amounts for one worker and period by writing Total, and sometimes
' Saldo and the Cap fields, onto entries of a concept collection keyed by concept code. Most
' methods follow one pattern: when a concept is flagged Capturado, a manually entered Cap value
' becomes its Total; otherwise the amount comes from other concepts, outstanding balances, the
' worker's credit data or the global gPARAMS02 parameters. Several methods read totals set by
' other calculations ("42", "PERC", "65"), so those must be computed earlier in the same run. Each
' method catches its own exceptions and shows them in a message box, so a failure leaves earlier
' writes in place and the run goes on.
Imports System.Windows.Forms

Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fondo de ahorro: keeps concepts "54" and "54A" equal. A captured nonzero Cap1 goes to both.
    ''' When not captured, both mirror the current Total of "42".
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado = True Then
                    ' Captured with Cap1 = 0 writes nothing, so both totals keep whatever they
                    ' already held.
                    If Not .Item("54").Cap1 = 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            ' The exception is swallowed here after being shown, so the caller cannot tell that
            ' this concept failed.
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured "54D" changes; its Total becomes Cap1 even when that is zero. An uncaptured
    ''' entry keeps its existing Total.
    ''' </summary>
    Public Function d_54D_ALIMENTOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim S As CLS_COLLECTION_CONCEPTOS
        Dim tra As CLS_TRABAJADORc
        Dim per As CLS_PERIODO
        Dim uma_, uma_m As Double
        Dim uma_mes, sbc, sbc_mes As Double
        Dim uma_mes_uni, sm_dias, sal_uma As Double
        Try
            S = mCONCEPTOS
            tra = mTRABAJADOR
            per = mPERIODO
            If S.Item("54D").Capturado = True Then
                S.Item("54D").Total = S.Item("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured "54B" gets Cap1 as Total, and a zero Cap1 gives Total 0, so the result always
    ''' equals Cap1. An uncaptured entry is left untouched.
    ''' </summary>
    Public Function d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54B").Capturado = True Then
                    If Not .Item("54B").Cap1 = 0 Then
                        .Item("54B").Total = .Item("54B").Cap1

                    Else
                        .Item("54B").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' December savings fund: a captured nonzero Cap1 is used directly. Otherwise Total mirrors
    ''' "42" and Saldo carries the running yearly amount.
    ''' </summary>
    Public Function d_54C_FONDO_AHORRO_DIC(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("54C").Capturado = True Then
                    If Not .Item("54C").Cap1 = 0 Then
                        .Item("54C").Total = .Item("54C").Cap1
                    End If
                Else
                    .Item("54C").Total = .Item("42").Total
                    ' When the annual collection has an entry for "54", Saldo is the annual
                    ' accumulated value of "54C" plus this period; for example, 1200 accumulated
                    ' plus 300 gives 1500. Without that entry Saldo starts at this period's Total.
                    If Not mANUALES.Item("54") Is Nothing Then
                        .Item("54C").Saldo = mANUALES.Item("54C").AcumuladoAnual + .Item("54C").Total
                    Else
                        .Item("54C").Saldo = .Item("54C").Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DIC : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 whether or not the concept is flagged
    ''' Capturado. For example, Cap1 = 0 and Cap2 = 250 gives 250. If all three are zero, Total is
    ''' left unchanged.
    ''' </summary>
    Public Function d_55_SOLO_POR_AYUDAR(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If Not .Item("55").Cap1 = 0 Then
                    .Item("55").Total = .Item("55").Cap1
                ElseIf Not .Item("55").Cap2 = 0 Then
                    .Item("55").Total = .Item("55").Cap2
                ElseIf Not .Item("55").Cap3 = 0 Then
                    .Item("55").Total = .Item("55").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_55_SOLO_POR_AYUDAR() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pensión alimenticia: a captured entry uses Cap1. Otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, keyed by the worker's company and key and by the
    ''' period's payroll type and key.
    ''' </summary>
    Public Function d_56_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tra As CLS_TRABAJADORc
        Dim S As CLS_COLLECTION_CONCEPTOS
        Dim per As CLS_PERIODO
        Dim dig As Double
        Try
            tra = mTRABAJADOR
            S = mCONCEPTOS
            per = mPERIODO

            If S.Item("56").Capturado Then
                S.Item("56").Total = S.Item("56").Cap1
            Else
                tra.LoadKardexBasico()
                ' The call receives the totals of "PERC", "51", "51A", "52" and "NOGR", with six
                ' zero arguments between them. Those concepts must already be calculated in this
                ' run.
                S.Item("56").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(tra.ClaveCompania, tra.Clave, per.TipoNomina, per.Clave, S.Item("PERC").Total, _
                                                                            S.Item("51").Total, S.Item("51A").Total, S.Item("52").Total, _
                                                                            0, 0, 0, 0, 0, 0, S.Item("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' FONACOT: a captured entry takes the first nonzero Cap value and stays unchanged if all are
    ''' zero. An uncaptured entry is rebuilt from the worker's outstanding balances.
    ''' </summary>
    Public Overridable Function d_57_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim S As CLS_COLLECTION_CONCEPTOS
        Dim sal As CLS_SALDOS
        Dim sal_resta As Double
        Try
            S = mCONCEPTOS

            If S.Item("57").Capturado = True Then
                If Not S.Item("57").Cap1 = 0 Then
                    S.Item("57").Total = S.Item("57").Cap1
                ElseIf Not S.Item("57").Cap2 = 0 Then
                    S.Item("57").Total = S.Item("57").Cap2
                ElseIf Not S.Item("57").Cap3 = 0 Then
                    S.Item("57").Total = S.Item("57").Cap3
                End If
            Else
                ' Total is reset before the loop because it accumulates over every balance row for
                ' concept "57". With no balance collection the Total stays 0.
                S.Item("57").Total = 0
                If Not mSALDOS Is Nothing Then
                    For Each sal In mSALDOS
                        If sal.ClaveConcepto = "57" Then
                            ' A row deducts its full Descuento while that leaves something owing;
                            ' otherwise it deducts only the remaining Saldo. For example, Saldo
                            ' 500 and Descuento 200 deduct 200 and leave 300. Saldo 150 and
                            ' Descuento 200 give sal_resta = -50, so 150 is deducted and Saldo
                            ' becomes 0.
                            sal_resta = sal.Saldo - sal.Descuento
                            S.Item("57").Total += IIf(sal_resta > 0, sal.Descuento, sal.Saldo)
                            ' Saldo and Cap1..Cap3 are overwritten on each matching row, so with
                            ' several rows they describe only the last one. Cap2 holds the running
                            ' Total at that point.
                            S.Item("57").Saldo = IIf(sal_resta > 0, sal_resta, 0)
                            S.Item("57").Cap1 = sal.MontoTotal
                            S.Item("57").Cap2 = S.Item("57").Total
                            S.Item("57").Cap3 = S.Item("57").Saldo
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same balance-driven rule as concept "57", applied to balance rows whose ClaveConcepto is
    ''' "60". A captured entry still takes the first nonzero Cap value.
    ''' </summary>
    Public Overridable Function d_60_PRESTAMO_FA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim S As CLS_COLLECTION_CONCEPTOS
        Dim sal As CLS_SALDOS
        Dim sal_resta As Double
        Try
            S = mCONCEPTOS

            If S.Item("60").Capturado = True Then
                If Not S.Item("60").Cap1 = 0 Then
                    S.Item("60").Total = S.Item("60").Cap1
                ElseIf Not S.Item("60").Cap2 = 0 Then
                    S.Item("60").Total = S.Item("60").Cap2
                ElseIf Not S.Item("60").Cap3 = 0 Then
                    S.Item("60").Total = S.Item("60").Cap3
                End If
            Else
                ' Reset so the loop sums only this period's deductions. Saldo and the Cap fields
                ' end up reflecting the last matching row.
                S.Item("60").Total = 0
                If Not mSALDOS Is Nothing Then
                    For Each sal In mSALDOS
                        If sal.ClaveConcepto = "60" Then
                            sal_resta = sal.Saldo - sal.Descuento
                            S.Item("60").Total += IIf(sal_resta > 0, sal.Descuento, sal.Saldo)
                            S.Item("60").Saldo = IIf(sal_resta > 0, sal_resta, 0)
                            S.Item("60").Cap1 = sal.MontoTotal
                            S.Item("60").Cap2 = S.Item("60").Total
                            S.Item("60").Cap3 = S.Item("60").Saldo
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60_PRESTAMO_FA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union life insurance: a captured entry takes the first nonzero Cap value. Otherwise the
    ''' charge depends on the worker type, but only when "PERC" is already positive.
    ''' </summary>
    Public Overridable Function d_61_SEG_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim S As CLS_COLLECTION_CONCEPTOS
        Dim tra As CLS_TRABAJADORc
        Try
            S = mCONCEPTOS
            tra = mTRABAJADOR

            If S.Item("61").Capturado = True Then
                If Not S.Item("61").Cap1 = 0 Then
                    S.Item("61").Total = S.Item("61").Cap1
                ElseIf Not S.Item("61").Cap2 = 0 Then
                    S.Item("61").Total = S.Item("61").Cap2
                ElseIf Not S.Item("61").Cap3 = 0 Then
                    S.Item("61").Total = S.Item("61").Cap3
                End If
            Else
                ' If "PERC" is zero or negative, "61" keeps its previous Total rather than being
                ' set to 0.
                If mCONCEPTOS.Item("PERC").Total > 0 Then
                    ' Worker types are compared after trimming. "SA" and "SB" are charged the
                    ' global SeguroVidaSindicato amount, and every other type is charged 0.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        S.Item("61").Total = gPARAMS02.SeguroVidaSindicato
                    Else
                        S.Item("61").Total = 0
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_61_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured "62" gets Cap1 as Total, zero included. An uncaptured entry is not touched.
    ''' </summary>
    Public Function d_62_CAJA_DE_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("62").Capturado = True Then
                    If Not .Item("62").Cap1 = 0 Then
                        .Item("62").Total = .Item("62").Cap1

                    Else
                        .Item("62").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_62_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept "63": a captured entry gets Cap1 as Total, and an uncaptured one is left as
    ''' is.
    ''' </summary>
    Public Function d_64A_PTMO_CAJA_DE_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado = True Then
                    If Not .Item("63").Cap1 = 0 Then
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
    ''' Infonavit credit deduction: counts the days to charge, then applies the formula for the
    ''' worker's credit type. A captured entry overrides everything with Cap1.
    ''' </summary>
    Public Function d_65_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO
            Dim factorUma As Double

            Dim diasCotizados As Integer
            ' Day counts are stored as concept totals. CInt rounds any fractional value to the
            ' nearest integer, with halves going to the even number.
            Dim infotra As Integer = CInt(mCONCEPTOS.Item("DVIG").Total)
            Dim infonoesp As Integer = CInt(mCONCEPTOS.Item("DVAC").Total)
            Dim infopsq As Integer = CInt(mCONCEPTOS.Item("DAUS").Total)
            Dim infoig As Integer = CInt(mCONCEPTOS.Item("DICG").Total)
            Dim infoipp As Integer = CInt(mCONCEPTOS.Item("DIPE").Total)
            Dim infoden As Integer = CInt(mCONCEPTOS.Item("DPEND").Total)
            Dim infoie As Integer = CInt(mCONCEPTOS.Item("DINCAP").Total)
            Dim dias_incapm As Integer = CInt(mCONCEPTOS.Item("DIASM").Total)
            Dim dias_incapt As Integer = CInt(mCONCEPTOS.Item("DIAST").Total)

            ' Added days minus subtracted days. For example, DVIG 15 with DINCAP 2 and DAUS 1
            ' gives 12.
            diasCotizados = infotra + infonoesp + infoden + infoig - (infoie + dias_incapm + dias_incapt + infopsq + infoipp)
            ' A credit that starts inside the period counts inclusive calendar days from its start
            ' date instead. A start on the 10th with a period ending on the 15th gives 6. When the
            ' worker leaves during the period, the count runs to the termination date instead.
            If t.FechaIniciaCredito > p.FechaInicial Then
                diasCotizados = DateDiff(DateInterval.Day, t.FechaIniciaCredito, p.FechaFinal) + 1
                If t.BajaEnPeriodo Then
                    diasCotizados = DateDiff(DateInterval.Day, t.FechaIniciaCredito, t.FechaBaja) + 1
                End If
            End If
            If C.Item("65").Capturado = True Then
                C.Item("65").Total = C.Item("65").Cap1
            Else
                ' A Tipo_mov_infonavit of 1 forces a zero deduction. Any other value computes by
                ' credit type.
                If t.Tipo_mov_infonavit <> 1 Then
                    If t.TipoCredito = 1 Or t.TipoCredito = 4 Then
                        ' Types 1 and 4 charge a percentage of the integrated salary. For example,
                        ' ValorCredito 20, SueldoIntegrado 500 and 12 days give 20 * 6000 / 100 =
                        ' 1200.
                        C.Item("65").Total = t.ValorCredito * (t.SueldoIntegrado * diasCotizados) / 100.0
                    ElseIf t.TipoCredito = 2 Then
                        ' Type 2 prorates a fixed monthly amount by days, for example 3000 / (30 /
                        ' 12) = 1200. With zero days the Double division gives Infinity, so the
                        ' Total becomes 0 instead of failing.
                        C.Item("65").Total = t.ValorCredito / (DateTime.DaysInMonth(p.FechaInicial.Year, p.FechaInicial.Month) / diasCotizados)
                    ElseIf t.TipoCredito = 3 Then
                        ' Type 3 expresses the credit in daily units: the UMA when the concept's
                        ' AplicaUma is "SI", otherwise the DF minimum wage. The monthly amount is
                        ' divided by the days in the month and multiplied by the counted days.
                        ' Cap3 keeps the raw ValorCredito.
                        factorUma = IIf(mCONCEPTOS.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        C.Item("65").Total = ((factorUma * t.ValorCredito) / DateTime.DaysInMonth(p.FechaInicial.Year, p.FechaInicial.Month)) * diasCotizados
                        C.Item("65").Cap3 = t.ValorCredito
                    End If
                    ' Saldo takes the annual accumulated value even for credit types other than 1
                    ' to 4, whose Total is left unchanged.
                    C.Item("65").Saldo = mANUALES.Item("65").AcumuladoAnual
                Else
                    C.Item("65").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_CreditoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing insurance is charged only while "65" has a nonzero Total, so the Infonavit
    ''' calculation must run first. Without it, "66" is set to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            Dim p As CLS_PERIODO = mPERIODO
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES

            If C.Item("65").Total <> 0 Then
                If C.Item("66").Capturado = True Then
                    If Not C.Item("66").Cap1 = 0 Then
                        C.Item("66").Total = C.Item("66").Cap1
                    ElseIf Not C.Item("66").Cap2 = 0 Then
                        C.Item("66").Total = C.Item("66").Cap2
                    ElseIf Not C.Item("66").Cap3 = 0 Then
                        C.Item("66").Total = C.Item("66").Cap3
                    Else
                        ' A captured entry whose three Cap values are all zero falls back to Cap1,
                        ' which gives a Total of 0.
                        C.Item("66").Total = C.Item("66").Cap1
                    End If
                Else
                    ' The full policy premium is charged at the start of a bimester. Later periods
                    ' charge only what is still missing from the bimester's accumulated amount.
                    ' For example, a premium of 15 with 10 already accumulated charges 5.
                    If p.IsBimestreInicio Then
                        C.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                    Else
                        If mANUALES.Item("66").AcumuladoBimestral = 0 Then
                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                        End If
                    End If
                End If
            Else
                C.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_MANTENIMIENTO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero Cap value for "66A" regardless of Capturado, and leaves Total
    ''' unchanged when all are zero.
    ''' </summary>
    Public Function d_66A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("66A").Cap1 = 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf Not .Item("66A").Cap2 = 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf Not .Item("66A").Cap3 = 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fondo de ahorro pair "67"/"67A": a captured "67" sets both from its Cap1. A captured "67A"
    ''' keeps its own Cap1 while "67" mirrors "42". Otherwise both mirror "42".
    ''' </summary>
    Public Function d_67_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado = True Then
                    If Not .Item("67").Cap1 = 0 Then
                        .Item("67").Total = .Item("67").Cap1
                        .Item("67A").Total = .Item("67").Cap1
                    End If
                Else
                    If .Item("67A").Capturado = True Then
                        If Not .Item("67A").Cap1 = 0 Then
                            .Item("67").Total = .Item("42").Total
                            .Item("67A").Total = .Item("67A").Cap1
                        End If
                    Else
                        .Item("67").Total = .Item("42").Total
                        .Item("67A").Total = .Item("42").Total
                        ' Saldo is only updated in the fully derived branch. It adds the yearly
                        ' accumulated values when the annual collection has a "67" entry;
                        ' otherwise it starts at this period's Total.
                        If Not mANUALES.Item("67") Is Nothing Then
                            .Item("67").Saldo = mANUALES.Item("67").AcumuladoAnual + .Item("67").Total
                            .Item("67A").Saldo = mANUALES.Item("67A").AcumuladoAnual + .Item("67A").Total
                        Else
                            .Item("67").Saldo = .Item("67").Total
                            .Item("67A").Saldo = .Item("67A").Total
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured "65A" takes the first nonzero Cap value or 0. An uncaptured entry keeps its
    ''' Total.
    ''' </summary>
    Public Function d_65A_TarjetaSalud(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("65A")
                If .Capturado = True Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                End If
                ' Exento and Gravado are zeroed on every call, whatever branch ran above.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_TarjetaSalud : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as "65A", applied to "65B": the Total comes from the first nonzero Cap only when
    ''' captured, and the exempt and taxed parts are always cleared.
    ''' </summary>
    Public Function d_65B_AnticipoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("65B")
                If .Capturado = True Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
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
    ''' Writes the same "66A" entry as d_66A_AJUSTE_INFONAVIT_, so whichever of the two runs later
    ''' decides the final Total. This one also zeroes Exento and Gravado.
    ''' </summary>
    Public Function d_66A_Uniformes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("66A")
                If .Capturado = True Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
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
    ''' Takes the first nonzero of Cap1 to Cap3 for "65D" without checking Capturado. If all are
    ''' zero, Total is left unchanged.
    ''' </summary>
    Public Function d_65D_LIBROS_INGLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If Not .Item("65D").Cap1 = 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf Not .Item("65D").Cap2 = 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf Not .Item("65D").Cap3 = 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero Cap rule for "65E". When every Cap value is zero, the previous Total
    ''' stays.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("65E").Cap1 = 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf Not .Item("65E").Cap2 = 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf Not .Item("65E").Cap3 = 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero Cap rule for "65H", independent of the Capturado flag.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                If Not .Item("65H").Cap1 = 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf Not .Item("65H").Cap2 = 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf Not .Item("65H").Cap3 = 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured "65I" gets Cap1 as Total, zero included. An uncaptured entry is left untouched.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado = True Then
                    If Not .Item("65I").Cap1 = 0 Then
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
End Class
