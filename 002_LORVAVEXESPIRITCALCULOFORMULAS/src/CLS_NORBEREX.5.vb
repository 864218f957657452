' Computes payroll deduction totals for one worker and one period. Each method reads and writes
' entries in the shared concept collection, keyed by concept code. A captured value (Cap1, then
' Cap2, then Cap3) usually takes priority; otherwise the total comes from worker data, the global
' parameters in gPARAMS02, or outstanding balances. Several methods read totals of other concepts
' such as PERC, 29, 56 and 59, so those must be calculated first. Some branches do not assign a
' total at all, and the prior Total is then kept. Any exception is shown in a message box and
' swallowed, which can leave a concept partly updated.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO

    '============================================================================ 54D PRESTAMO FONDO DE AHORRO
    Public Function d_54D_PRESTAMO_FONDO_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '54D Prestamo Fondo Ahorro
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    ' The first non-zero captured amount wins. If all three are zero, Total is not
                    ' touched and keeps its prior value.
                    If .Item("54D").Cap1 <> 0 Then .Item("54D").Total = .Item("54D").Cap1 Else If .Item("54D").Cap2 <> 0 Then .Item("54D").Total = .Item("54D").Cap2 Else If .Item("54D").Cap3 <> 0 Then .Item("54D").Total = .Item("54D").Cap3
                Else
                    ' Reset before accumulating, because the loop below adds to Total instead of
                    ' assigning it.
                    .Item("54D").Total = 0
                    'UNA SOLA DEDUCCION DE LOS SALDOS
                    If Not mSALDOS Is Nothing Then
                        Dim msaldo As CLS_SALDOS
                        ' Every balance entry for 54D adds to Total. Saldo is overwritten on each
                        ' match, so with several entries only the last one's remainder survives.
                        For Each msaldo In mSALDOS
                            Dim Saldo = 0R
                            If msaldo.ClaveConcepto = "54D" Then
                                Saldo = msaldo.Saldo - msaldo.Descuento
                                With mCONCEPTOS("54D")
                                    ' Deducts the scheduled discount while the balance covers it,
                                    ' otherwise only what is left. For example, balance 500 with
                                    ' discount 200 gives 200 and leaves 300, while balance 150
                                    ' with discount 200 gives 150 and leaves 0.
                                    .Total += IIf(Saldo > 0, msaldo.Descuento, msaldo.Saldo)
                                End With
                                mCONCEPTOS("54D").Saldo = IIf(Saldo > 0, Saldo, 0)
                            End If
                        Next
                    End If
                End If
                ' Applies after both the captured and the balance branches, so a captured amount
                ' is also cleared when there are no perceptions (PERC is 0) or when concept 29 has
                ' a positive total.
                If .Item("PERC").Total = 0 Then
                    .Item("54D").Total = 0
                ElseIf .Item("29").Total > 0 Then
                    .Item("54D").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function
    'PENSION ALIMENTICIA
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '55
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mCONCEPTO = .Item("55")
                    If .Item("55").Capturado Then
                        ' A captured pension takes only Cap1, even when Cap1 is zero; Cap2 and
                        ' Cap3 are ignored here.
                        .Item("55").Total = .Item("55").Cap1
                    Else
                        With mTRABAJADOR
                            ' The worker's basic kardex is loaded only on the computed path, right
                            ' before the pension calculation.
                            .LoadKardexBasico()
                        End With
                        ' The shared calculation gets the company, worker, payroll-type and period
                        ' keys plus the current totals of PERC, 51, 51A, 52, 45, 42, 53A and 59.
                        ' All of these must already be computed, including 59, which is defined
                        ' later in this file.
                        .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, .Item("45").Total, .Item("42").Total, .Item("53A").Total, .Item("59").Total, 0R)
                    End If


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    '============================================================================ 56 Credito Infonavit
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '56
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Each day counter is converted with CInt, which rounds half to even, so
                    ' fractional day totals are rounded before summing.
                    Dim mvig = CInt(mCONCEPTOS.Item("DVIG").Total)
                    Dim mvac = CInt(mCONCEPTOS.Item("DVAC").Total)
                    Dim maus = CInt(.Item("DAUS").Total + .Item("DIPE").Total)
                    Dim micg = CInt(.Item("DICG").Total)
                    Dim mpend = CInt(.Item("DPEND").Total)
                    Dim mincap = CInt(.Item("DINCAP").Total)
                    Dim masm = CInt(.Item("DIASM").Total)
                    Dim mtst = CInt(.Item("DIAST").Total)
                    ' Sums validity, vacation, pending, DICG, absence (DAUS plus DIPE),
                    ' incapacity, DIASM and DIAST days into the base day count for the credit.
                    Dim mDiasTrabajados = CInt(mvig + mvac + mpend + micg + maus + mincap + masm + mtst)
                    ' When the credit starts inside the period, days are counted from the
                    ' credit start to the period end, inclusive of the start. For example,
                    ' starting on the 10th with the period ending on the 15th gives 6.
                    ' A start after the period end gives 0.
                    If mTRABAJADOR.FechaIniciaCredito > mPERIODO.FechaInicial Then
                        ' When this applies, the date-based count replaces the summed counters
                        ' entirely, so absences in the period no longer reduce it.
                        mDiasTrabajados = Math.Max(0, CInt(DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mPERIODO.FechaFinal)) + 1)
                    End If
                    If .Item("56").Capturado Then
                        ' A captured credit uses Cap1 only; a zero Cap1 yields 0.
                        If .Item("56").Cap1 <> 0 Then .Item("56").Total = .Item("56").Cap1 Else .Item("56").Total = 0
                    Else
                        ' Credit types other than 1 to 4 assign nothing, and the total keeps its
                        ' prior value.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' A percentage of the integrated salary over the counted days. For
                            ' example, value 20, integrated salary 300 and 15 days give 20 × 4500
                            ' / 100 = 900.
                            .Item("56").Total = ((mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * mDiasTrabajados)) / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' A fixed monthly amount prorated by the days of the period's starting
                            ' month. For example, 1500 in a 30-day month with 15 days gives 1500 /
                            ' (30 / 15) = 750.
                            .Item("56").Total = mTRABAJADOR.ValorCredito / (DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) / mDiasTrabajados)
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Chooses the UMA daily value when the worker's Aplica_Uma is "SI",
                            ' otherwise the minimum wage parameter.
                            Dim UMA_Diario = CDbl(IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            ' A multiple of the daily reference value, turned into a daily rate
                            ' over the month and multiplied by the days. For example, 100 × 30 /
                            ' 30 × 15 = 1500.
                            .Item("56").Total = (((UMA_Diario * mTRABAJADOR.ValorCredito) / DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)) * mDiasTrabajados)

                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavit : " & ex.Message)
        End Try
    End Function
    '============================================================================ 56A Ajuste del Infonavit
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Captured flags are not checked here: the first non-zero of Cap1, Cap2 and Cap3 is used.
        ' If all are zero, Total keeps its prior value.
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    '============================================================================ 56B SEGURO-VIVIENDA PATRONAL INC CALCULO
    Public Overridable Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            ' The insurance applies only when concept 56 already has a non-zero
                            ' total, so 56 must be calculated before this method.
                            If mCONCEPTOS.Item("56").Total <> 0 Then
                                If mCONCEPTOS("56B").Capturado Then
                                    ' If all three captured amounts are zero, the last branch
                                    ' assigns Cap1, which is zero, so the total ends as 0.
                                    If mCONCEPTOS.Item("56B").Cap1 <> 0 Then mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap1 Else If mCONCEPTOS.Item("56B").Cap2 <> 0 Then mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap2 Else If mCONCEPTOS.Item("56B").Cap3 <> 0 Then mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap3 Else mCONCEPTOS.Item("56B").Total = mCONCEPTOS("56B").Cap1
                                Else
                                    ' Inside the innermost With, .Item reads from mANUALES, so the
                                    ' accumulated bimonthly amount comes from the annual
                                    ' collection, not from the period concepts.
                                    If .Item("56B").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        'Verifica si ya es fin de bimestre
                                        If mPERIODO.IsBimestreFin Then
                                            ' Charges only the part of the policy not yet covered,
                                            ' and only at the end of a bimester. For example,
                                            ' policy 15 with 10 accumulated charges 5. In other
                                            ' periods Total is left unchanged.
                                            mCONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("56B").AcumuladoBimestral
                                        End If
                                    Else
                                        ' Nothing is charged once the accumulated amount reaches
                                        ' or exceeds the policy.
                                        mCONCEPTOS.Item("56B").Total = 0
                                    End If
                                End If

                            Else
                                mCONCEPTOS.Item("56B").Total = 0
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_MANTENIMIENTO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    '============================================================================ 57 Fonacot
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("57").Capturado Then
                    ' Same priority as the other captured concepts. With all three at zero, Total
                    ' keeps its prior value.
                    If .Item("57").Cap1 <> 0 Then .Item("57").Total = .Item("57").Cap1 Else If .Item("57").Cap2 <> 0 Then .Item("57").Total = .Item("57").Cap2 Else If .Item("57").Cap3 <> 0 Then .Item("57").Total = .Item("57").Cap3
                Else

                    ' Reset here because the balance loop accumulates into Total. Unlike 54D, this
                    ' result is not cleared afterward for missing perceptions or concept 29.
                    .Item("57").Total = 0
                    'UNA SOLA DEDUCCION DE LOS SALDOS
                    If Not mSALDOS Is Nothing Then
                        Dim msaldo As CLS_SALDOS
                        For Each msaldo In mSALDOS
                            Dim Saldo = 0R
                            If msaldo.ClaveConcepto = "57" Then
                                Saldo = msaldo.Saldo - msaldo.Descuento
                                With mCONCEPTOS("57")
                                    .Total += IIf(Saldo > 0, msaldo.Descuento, msaldo.Saldo)
                                End With
                                ' Negative remainders are stored as 0. For example, balance 150
                                ' with discount 200 leaves 0, not -50.
                                mCONCEPTOS("57").Saldo = IIf(Saldo > 0, Saldo, 0)
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    '============================================================================ 58 SINDICATOS
    Public Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '58
        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    ' A captured dues amount uses Cap1 only.
                    If .Item("58").Cap1 <> 0 Then .Item("58").Total = .Item("58").Cap1 Else .Item("58").Total = 0
                ElseIf mCONCEPTOS("PERC").Total > 0 Then
                    ' Only SA and SB worker types get the fixed union dues. Other types, or a PERC
                    ' total of 0, leave Total unchanged.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    '============================================================================ 58A CUOTA DE INSCRIPCION
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then .Item("58A").Total = .Item("58A").Cap1 Else .Item("58A").Total = 0
                Else

                    ' VB's And binds tighter than Or, so the last group is true when the
                    ' last-movement date falls inside the period or when there are pending days.
                    ' The "A" movement check and the SA/SB type check must also hold.
                    If (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or .Item("DPEND").Total > 0) Then
                        ' When the conditions fail, nothing is assigned and the prior total
                        ' remains.
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try

    End Function

    '============================================================================ 59 ALIMENTOS
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasTrabajados = 0R
            Dim PremioAsistencia = 0R
            Dim FaltasPremioPuntualidadasistencia As Double
            Dim DiasBaseCalculo = 0R
            With mCONCEPTOS
                ' The base days are validity plus DICG days, less the worker's incapacity and
                ' absence days. The result can be negative if those deductions exceed the counted
                ' days.
                DiasBaseCalculo = .Item("DVIG").Total + .Item("DICG").Total
                DiasBaseCalculo = DiasBaseCalculo - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo

                If .Item("50").Capturado Then
                    DiasTrabajados = CDbl(mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total)
                Else
                    DiasTrabajados = .Item("DVIG").Total
                End If

                FaltasPremioPuntualidadasistencia = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)

                PremioAsistencia = FaltasPremioPuntualidadasistencia * 0.1666

                Dim VccionSM = gPARAMS02.SalarioMinimoDf
                Dim Salario_Asistencia = (VccionSM * 0.2) / 8.33 * 100
                ' A captured amount uses Cap1 only, and a zero Cap1 gives 0.
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then .Item("59").Total = .Item("59").Cap1 Else .Item("59").Total = 0
                Else
                    'Descentralizados
                    If (Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29") Then
                        .Item("59").Total = 0
                    Else
                        ' Twenty percent of the minimum wage per base day. For example, minimum
                        ' wage 200 with DVIG 15, one incapacity day and two absence days gives 40
                        ' × 12 = 480.
                        .Item("59").Total = (VccionSM * 0.2) * DiasBaseCalculo

                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    '============================================================================ 60 SEG VIDA SINDICATO
    Public Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado Then
                    If .Item("60").Cap1 <> 0 Then .Item("60").Total = .Item("60").Cap1 Else If .Item("60").Cap2 <> 0 Then .Item("60").Total = .Item("60").Cap2 Else If .Item("60").Cap3 <> 0 Then .Item("60").Total = .Item("60").Cap3
                Else
                    ' When perceptions are 0, no assignment is made, and a previous total remains.
                    If mCONCEPTOS("PERC").Total > 0 Then
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                        Else
                            .Item("60").Total = 0
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    '============================================================================ 64 Caja de ahorro
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only the captured case is handled. Without capture, Total is left as it was.
            If mCONCEPTOS("64").Capturado Then
                If mCONCEPTOS("64").Cap1 <> 0 Then mCONCEPTOS("64").Total = mCONCEPTOS("64").Cap1 Else mCONCEPTOS("64").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '============================================================================ 64A Caja de Ahorro
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then .Item("64A").Total = .Item("64A").Cap1 Else .Item("64A").Total = 0
                End If
                ' Runs after the capture check, so a captured amount is also cleared when there
                ' are no perceptions or concept 29 is positive.
                If .Item("PERC").Total = 0 Then
                    .Item("64A").Total = 0
                ElseIf .Item("29").Total > 0 Then
                    .Item("64A").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function


    '   Funciones Generales

    '65 DESCUENTO GAFETE
    Public Function d_65_DescuentoGafete(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("65")
                If .Capturado Then
                    ' Falls back to 0 when all captured amounts are zero. When not captured, Total
                    ' keeps its prior value.
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                End If
                ' Exento and Gravado are cleared whether or not the amount was captured, so this
                ' deduction never carries exempt or taxed portions.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_DescuentoGafete : " & ex.Message)
        End Try
    End Function

    '65A TARJETA SALUD
    Public Function d_65A_TarjetaSalud(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("65A")
                If .Capturado Then
                    ' Same capture priority and zero fallback as 65; exempt and taxed parts are
                    ' cleared afterward in every case.
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                End If
                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_65_TarjetaSalud : " & ex.Message)
        End Try
    End Function

    '65B ANTICIPO NOMINA
    Public Function d_65B_AnticipoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("65B")
                If .Capturado Then
                    ' If not captured, the existing Total stays; only Exento and Gravado are
                    ' reset.
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                End If
                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_AnticipoNomina : " & ex.Message)
        End Try
    End Function

    '66 RESPONSABILIDAD
    Public Function d_66_Responsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("66")
                If .Capturado Then
                    ' Cap1 has the highest priority, then Cap2, then Cap3; all zero gives 0.
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                End If
                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_66_Responsabilidad : " & ex.Message)
        End Try
    End Function

    '66A UNIFORMES
    Public Function d_66A_Uniformes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("66A")
                If .Capturado Then
                    ' Exempt and taxed parts are zeroed below regardless of the capture state.
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_Uniformes : " & ex.Message)
        End Try
    End Function

    '============================================================================ 65D LIBROS DE INGLES
    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The Capturado flag is ignored: any non-zero captured amount sets the total. If
                ' all are zero, the previous total is kept.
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
    '============================================================================ 65E Otras Deducciones
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same priority as 65D, without checking Capturado. When all three are zero, the
                ' total is not changed.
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

End Class
