' Computes one worker's payroll concept amounts for one period: base salary, fees, seventh day,
' paid and unpaid absence days, commissions and extra quarters. Each method reads and writes items
' of the shared mCONCEPTOS collection by key. It sets Total, then sets Exento to zero and Gravado
' to Total minus Exento, and returns no value of its own. Income items 01, 01A, 01B, 03 and 04 are
' added into the PGR1 accumulator, so each of those methods must run only once per calculation.
' Day-count items such as DVIG, SEPD, DNOM and DIASF link the methods: a captured day count is
' copied into them, and without a capture a concept reads them back, so the order of calls
' matters.
Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

#Region " Declaraciones "

    Private OPERACION As String

#End Region

#Region " CONCEPTOS "
#Region " GROUP : 01.- INGRESOS "
    ''' <summary>
    ''' Base salary for the period. A capture wins: Cap1 is a number of days paid at SueldoDiario;
    ''' failing that, Cap2 is a finished amount; failing that, the salary is zero. Without a
    ''' capture, the days come from DVIG. When the worker had a salary movement inside the period
    ''' dates, those days are split between the new SueldoDiario and SalarioAnterior. mANUALES,
    ''' mSALDOS and mTIEMPoEXTRA are not read.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Periodo As CLS_PERIODO = mPERIODO

                    ' Capturado marks a manual or historic capture for item 01; when it is set,
                    ' DVIG and the movement split are ignored entirely.
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned here, not added to, while p_02_SeptimoDia adds its
                            ' Cap1 days with +=, so DNOM ends up holding both day counts only when
                            ' this method runs first.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                        Else
                            ' Cap2 is taken as a finished amount and is not multiplied by
                            ' SueldoDiario; with Cap1 and Cap2 both zero the salary is 0.
                            If .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2 'DIAS DE PRIMA DOMINICAL 
                            Else
                                .Item("01").Total = 0
                            End If
                        End If
                    Else
                        ' Both PagoVigencia branches copy DVIG.Total into Cap1, so the days paid
                        ' are the period's DVIG total whatever the setting holds.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                        Else
                            'quincena periodo normal
                            .Item("01").Cap1 = .Item("DVIG").Total
                        End If

                        ' The worker passes itself as the first argument; a true result sends the
                        ' salary through the split below, using DiasMovimiento as the days at the
                        ' new salary.
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                            Dim DifDias As Integer = 0
                            ' One day is taken off the new-salary share only when all five
                            ' conditions hold: a category starting with Q, a 16-day period,
                            ' CategoriaFactor C, PagoConfianza set and IsMesFin. Because the old
                            ' share is DVIG minus the same reduced count, the removed day moves to
                            ' the old salary rather than vanishing.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mPERIODO.IsMesFin Then
                                DifDias = 1
                            End If
                            ' Example: SueldoDiario 500, SalarioAnterior 450, DVIG 15,
                            ' DiasMovimiento 6 and DifDias 0 give 500×6 = 3000 plus 450×9 = 4050,
                            ' a Total of 7050. With DVIG 16 and DifDias 1 the result is 500×5 =
                            ' 2500 plus 450×11 = 4950, a Total of 7450.
                            Dim PagoNuevoSueldo As Double = (mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - DifDias))
                            Dim PagoSueldoAnterior As Double = (mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - DifDias)))
                            .Item("01").Total = PagoNuevoSueldo + PagoSueldoAnterior
                        Else
                            ' With no movement the salary is plain days times daily salary; for
                            ' example, 15 DVIG days at 500 give 7500. Neither uncaptured path
                            ' writes DNOM.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If
                    ' Salary is fully taxable here: Exento is forced to 0, so Gravado equals
                    ' Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    ' PGR1 is a running total shared with the other income methods. It is added to
                    ' and never reset here, so a second call in the same calculation would count
                    ' the salary twice.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("01").Total
                End With
            End With
        Catch E As Exception
            ' On any error the message names the method, and items already written keep their new
            ' values; the exception does not reach the caller.
            MessageBox.Show("p_01_SUELDO_ : " & E.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fee income. A captured Cap1 is used as the amount as it stands; otherwise the worker's full
    ''' SueldoMensual is paid, with no scaling by the period's days. The result is added to PGR1 and
    ''' is fully taxable.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim ConceptoHonorarios As CLS_CONCEPTO = .Item("01A")
                With mTRABAJADOR
                    If ConceptoHonorarios.Capturado Then
                        ConceptoHonorarios.Total = ConceptoHonorarios.Cap1
                    Else
                        ConceptoHonorarios.Total = mTRABAJADOR.SueldoMensual
                    End If
                End With
                ' Only Total feeds PGR1, so it can be accumulated before Exento and Gravado are
                ' set.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("01A").Total
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_01A_Honorarios : " & E.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assimilated fee income has no computed default: only a capture sets Total, from Cap1.
    ''' Without a capture, whatever Total the item already holds is kept and is still added into
    ''' PGR1, so a preloaded or zero value flows through unchanged.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim ConceptoHonorariosAsm As CLS_CONCEPTO = .Item("01B")
                If ConceptoHonorariosAsm.Capturado Then
                    'Existe un historico
                    ConceptoHonorariosAsm.Total = ConceptoHonorariosAsm.Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & E.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay, computed as days times SueldoDiario. A captured Cap1 also feeds DNOM and
    ''' SEPD; otherwise Cap2 or Cap3 is used, in that order, as a finished amount. Without a capture
    ''' the days come from SEPD, with PagoVigencia choosing between its Cap1 and its Total. Unlike
    ''' salary, this amount is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = .Item("02")
                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is increased rather than replaced, and SEPD.Total is overwritten
                        ' with the captured days, so later readers of SEPD see this capture.
                        .Item("DNOM").Total += Concepto.Cap1
                        mCONCEPTOS.Item("SEPD").Total = Concepto.Cap1
                    Else
                        ' The first non-zero of Cap2 and Cap3 becomes Total directly, without
                        ' SueldoDiario; if Cap1, Cap2 and Cap3 are all zero, the result is 0.
                        If Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        Else
                            If Concepto.Cap3 <> 0 Then
                                Concepto.Total = Concepto.Cap3
                            Else
                                Concepto.Total = 0
                            End If
                        End If
                    End If
                Else
                    ' The comparison is exact: only the value NO reads SEPD.Cap1, and any other
                    ' value, including a lowercase no, reads SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Concepto.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        'quincena periodo normal
                        Concepto.Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' Example: 2 seventh days at a SueldoDiario of 400 give a Total of 800.
                    Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_02_SeptimoDia : " & E.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absences, as a negative amount. A captured Cap1 is a day count that is written
    ''' to DIASF and charged at SueldoDiario; otherwise Cap2 or Cap3 is used as a finished amount.
    ''' Without a capture, DIASF supplies the days. Nothing is added to PGR1.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = .Item("02A")
                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        'Faltas Por Recibo 
                        .Item("DIASF").Total = Concepto.Cap1
                        'Hay dias de faltas
                        Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        ' Cap2 and Cap3 are stored as they are, with no sign flip, so a capture
                        ' meant as a deduction must already be negative.
                        If Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        Else
                            If Concepto.Cap3 <> 0 Then
                                Concepto.Total = Concepto.Cap3
                            Else
                                Concepto.Total = 0

                            End If
                        End If
                    End If
                Else
                    ' Cap1 is refreshed from DIASF, so the stored item shows the days that were
                    ' charged.
                    Concepto.Cap1 = .Item("DIASF").Total
                    ' Both sides of the 15-day test compute the same figure: for example, 3 DIASF
                    ' days at 400 give -1200, and 20 days give -8000.
                    If .Item("DIASF").Total >= 15 Then

                        Concepto.Total = (.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    Else

                        Concepto.Total = (.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1

                    End If
                End If
                Concepto.Exento = 0
                Concepto.Gravado = Concepto.Total - Concepto.Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & E.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sick-leave incapacity deduction, following the same pattern as p_02A_FaltaInjust with DINCAP
    ''' as its day store. Captured Cap1 days are copied to DINCAP and charged negatively at
    ''' SueldoDiario, Cap2 or Cap3 are taken as already-signed amounts, and without a capture the
    ''' DINCAP days are charged.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = .Item("02B")
                If Concepto.Capturado Then
                    'Existe un historico
                    If Concepto.Cap1 <> 0 Then
                        .Item("DINCAP").Total = Concepto.Cap1
                        Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        Else
                            If Concepto.Cap3 <> 0 Then
                                Concepto.Total = Concepto.Cap3
                            Else
                                Concepto.Total = 0
                            End If
                        End If
                    End If
                Else
                    'Sin Historial de Capturas

                    Concepto.Cap1 = .Item("DINCAP").Total
                    ' Example: 4 DINCAP days at 350 give -1400, and zero days give 0.
                    Concepto.Total = (.Item("DINCAP").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                Concepto.Exento = 0
                Concepto.Gravado = Concepto.Total - Concepto.Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_02B_IncapEG : " & E.Message)
        End Try
    End Function
    ''' <summary>
    ''' Maternity incapacity deduction using DIASM as the day store. A captured Cap1 is written to
    ''' DIASM and charged negatively; Cap2 and Cap3 are unsigned fallbacks; without a capture the
    ''' DIASM days are charged.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = .Item("02C")
                If Concepto.Capturado Then
                    'Existe un historico

                    If Concepto.Cap1 <> 0 Then
                        .Item("DIASM").Total = Concepto.Cap1
                        Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        Else
                            If Concepto.Cap3 <> 0 Then
                                Concepto.Total = Concepto.Cap3
                            Else
                                Concepto.Total = 0
                            End If
                        End If
                    End If
                Else

                    Concepto.Cap1 = .Item("DIASM").Total
                    ' Example: 28 DIASM days at 300 give -8400.
                    Concepto.Total = .Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                    'EXISTE INCAPACIDAD POR MATERNIDAD

                End If
                Concepto.Exento = 0
                Concepto.Gravado = Concepto.Total - Concepto.Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & E.Message)
        End Try
    End Function
    ''' <summary>
    ''' Work-risk incapacity deduction, following the same capture and fallback order, with DIAST
    ''' holding the day count shared with other code.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = .Item("02D")
                If Concepto.Capturado Then
                    'Existe un historico
                    If Concepto.Cap1 <> 0 Then
                        .Item("DIAST").Total = Concepto.Cap1
                        Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        Else
                            If Concepto.Cap3 <> 0 Then
                                Concepto.Total = Concepto.Cap3
                            Else
                                Concepto.Total = 0
                            End If
                        End If
                    End If
                Else

                    Concepto.Cap1 = .Item("DIAST").Total
                    ' Example: 2 DIAST days at 450 give -900; Cap1 keeps the 2.
                    Concepto.Total = (.Item("DIAST").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                Concepto.Exento = 0
                Concepto.Gravado = Concepto.Total - Concepto.Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_02D_IncapRT : " & E.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction for the days stored in DIASO. A captured Cap1 is copied there and charged
    ''' negatively at SueldoDiario, with Cap2 and Cap3 as unsigned fallbacks.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = .Item("02E")
                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        .Item("DIASO").Total = Concepto.Cap1
                        Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        Else
                            If Concepto.Cap3 <> 0 Then
                                Concepto.Total = Concepto.Cap3
                            Else
                                Concepto.Total = 0
                            End If
                        End If
                    End If
                Else
                    Concepto.Cap1 = .Item("DIASO").Total
                    Concepto.Total = (.Item("DIASO").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                Concepto.Exento = 0
                Concepto.Gravado = Concepto.Total - Concepto.Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & E.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unpaid-leave deduction, with DIASP as its day store. It follows the same capture, fallback
    ''' and negative-charge steps as the other absence methods.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = .Item("02F")
                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        .Item("DIASP").Total = Concepto.Cap1
                        Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        Else
                            If Concepto.Cap3 <> 0 Then
                                Concepto.Total = Concepto.Cap3
                            Else
                                Concepto.Total = 0
                            End If
                        End If
                    End If
                Else

                    Concepto.Cap1 = .Item("DIASP").Total
                    Concepto.Total = (.Item("DIASP").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                Concepto.Exento = 0
                Concepto.Gravado = Concepto.Total - Concepto.Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & E.Message)
        End Try
    End Function

    ''' <summary>
    ''' Late-arrival deduction. Each unit in Cap1 or DIASR is charged as a full SueldoDiario, so 2
    ''' units at 300 give -600.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = .Item("02G")
                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        .Item("DIASR").Total = Concepto.Cap1
                        Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        Else
                            If Concepto.Cap3 <> 0 Then
                                Concepto.Total = Concepto.Cap3
                            Else
                                Concepto.Total = 0
                            End If
                        End If
                    End If

                Else
                    Concepto.Cap1 = .Item("DIASR").Total
                    Concepto.Total = (.Item("DIASR").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                Concepto.Exento = 0
                Concepto.Gravado = Concepto.Total - Concepto.Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_02G_Retardos : " & E.Message)
        End Try
    End Function
    ''' <summary>
    ''' Suspension deduction using DIASS. A captured Cap1 is written there and charged negatively,
    ''' and without a capture DIASS supplies the days.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = .Item("02H")
                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        .Item("DIASS").Total = Concepto.Cap1
                        Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        Else
                            If Concepto.Cap3 <> 0 Then
                                Concepto.Total = Concepto.Cap3
                            Else
                                Concepto.Total = 0
                            End If
                        End If
                    End If
                Else
                    Concepto.Cap1 = .Item("DIASS").Total
                    Concepto.Total = (.Item("DIASS").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                Concepto.Exento = 0
                Concepto.Gravado = Concepto.Total - Concepto.Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_02H_Suspendido : " & E.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave is paid, not deducted: the uncaptured path charges DPXP days at SueldoDiario
    ''' as a positive amount. A capture behaves differently from the other absence methods: Cap1 is
    ''' the amount itself, not a day count, Cap2 and Cap3 are ignored, and DPXP is not written.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = .Item("02P")
                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        Concepto.Total = Concepto.Cap1
                    Else
                        Concepto.Total = 0
                    End If
                Else
                    ' Example: 5 DPXP days at 400 give 2000, with Cap1 left at 5.
                    Concepto.Cap1 = .Item("DPXP").Total
                    Concepto.Total = (.Item("DPXP").Total) * mTRABAJADOR.SueldoDiario
                End If
                Concepto.Exento = 0
                Concepto.Gravado = Concepto.Total - Concepto.Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & E.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 days are written to DIASC and, like the DIASC days without a capture, are
    ''' paid at SueldoDiario as a positive amount.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = .Item("02I")

                ' As in the deduction methods, Cap2 and Cap3 are finished amounts used as they
                ' are; no path adds to PGR1.
                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        .Item("DIASC").Total = Concepto.Cap1
                        Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        Else
                            If Concepto.Cap3 <> 0 Then
                                Concepto.Total = Concepto.Cap3
                            Else
                                Concepto.Total = 0
                            End If
                        End If
                    End If
                Else
                    Concepto.Cap1 = .Item("DIASC").Total
                    Concepto.Total = (.Item("DIASC").Total) * mTRABAJADOR.SueldoDiario
                End If
                Concepto.Exento = 0
                Concepto.Gravado = Concepto.Total - Concepto.Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & E.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation-rest deduction using DIASX as its day store. It follows the same capture order and
    ''' negative day charge as p_02A_FaltaInjust.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO = .Item("02J")
                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        .Item("DIASX").Total = Concepto.Cap1
                        Concepto.Total = Concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        Else
                            If Concepto.Cap3 <> 0 Then
                                Concepto.Total = Concepto.Cap3
                            Else
                                Concepto.Total = 0
                            End If
                        End If
                    End If
                Else
                    Concepto.Cap1 = .Item("DIASX").Total
                    ' Example: 6 DIASX days at 500 give -3000.
                    Concepto.Total = (.Item("DIASX").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                Concepto.Exento = 0
                Concepto.Gravado = Concepto.Total - Concepto.Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & E.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions have no Capturado check: the first non-zero of Cap1, Cap2 and Cap3 becomes
    ''' Total. If all three are zero, Total is not reset and keeps its prior value, which is still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                Else
                    If .Item("03").Cap2 <> 0 Then
                        .Item("03").Total = .Item("03").Cap2
                    Else
                        If .Item("03").Cap3 <> 0 Then
                            .Item("03").Total = .Item("03").Cap3
                        End If
                    End If
                End If

                ' Uses += on the shared PGR1 accumulator, the same as the other income methods.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & E.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra quarters. A capture prices Cap1 quarters at the gPARAMS02.CuartosExtras rate and adds
    ''' Cap2 as an extra amount. Otherwise CLS_CALCULO.CalculoCuartosExtras is queried for the
    ''' worker and the period, and the first row of its table gives the count and the cost.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Tabla As New DataTable
                Dim Registro As DataRow
                Dim Total As Double = 0
                Dim CantidadTotal As Integer = 0
                Dim Periodo As CLS_PERIODO = mPERIODO
                ' Total is zeroed first, so a missing result table leaves 0 rather than a value
                ' left from an earlier run.
                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    ' Example: Cap1 of 4 quarters at a rate of 80, plus Cap2 of 50, gives 370.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else
                    With mTRABAJADOR
                        ' Company and worker keys are trimmed and the form key is uppercased and
                        ' trimmed before the lookup over FechaInicial to FechaFinal.
                        Tabla = CLS_CALCULO.CalculoCuartosExtras(.ClaveCompania.Trim, .Clave.Trim, Periodo.FechaInicial, Periodo.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    End With
                    ' A Nothing table skips both assignments, so Total stays 0 and Cap1 keeps its
                    ' previous value. An empty table still writes 0 to both, since Total and
                    ' CantidadTotal start at 0.
                    If Not Tabla Is Nothing Then
                        If Tabla.Rows.Count > 0 Then
                            Registro = Tabla.Rows(0)
                            ' Only the first row is read, and a DBNull in COSTO_TOTAL or
                            ' TOTAL_CUARTOS becomes 0.
                            Total = IIf(Not IsDBNull(Registro.Item("COSTO_TOTAL")), Registro.Item("COSTO_TOTAL"), 0)
                            CantidadTotal = IIf(Not IsDBNull(Registro.Item("TOTAL_CUARTOS")), Registro.Item("TOTAL_CUARTOS"), 0)
                        End If
                        ' Cap1 receives the quarter count, the same meaning Cap1 has on the
                        ' captured path.
                        .Item("04").Cap1 = CantidadTotal
                        .Item("04").Total = Total
                    End If
                End If

                ' Extra quarters join PGR1 like the other income items and are then marked fully
                ' taxable.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch E As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & E.Message)
        End Try
    End Function

#End Region

#End Region


End Class
