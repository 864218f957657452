' Computes payroll concept amounts for one worker in one period, one method per concept, each
' keyed by a code in the shared mCONCEPTOS collection. Most methods follow one pattern: a captured
' concept takes its amount from Cap1 (usually days times SueldoDiario), then Cap2, then Cap3. A
' non-captured concept reads its days from a companion day-count concept and multiplies them by
' the daily wage, with absence concepts negated. Several methods write those companion totals, so
' the order of calls matters, and the income methods add into the running PGR1 total with +=.
' Errors are shown in a message box and are not rethrown.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports MINETRA.ASSEMBLY
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_CRYSTAL_BELVOTRA
        Implements I_FORMULARIO

        Private OPERACION As String

        ' *** SUELDO***
        ''' <summary>
        ''' p_01_Sueldo: Ingreso Gravado
        ''' </summary>
        ''' <remarks>Calcula el Sueldo del trabajador de acuerdo a los importes calculados en el periodo</remarks>
        Public Function p_01_Sueldo( _
                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' Each concept ends with Exento at zero and Gravado equal to Total, so the whole
            ' amount counts as taxable income.
            Try
                With mTRABAJADOR
                    With mPERIODO
                        ' Only the innermost With applies to leading dots, so every .item here
                        ' resolves against mCONCEPTOS; worker and period members are reached
                        ' through their variable names.
                        With mCONCEPTOS
                            ' A captured concept has values entered by hand. Cap1 is read as days,
                            ' and Cap2 is used as a ready amount only when Cap1 is zero.
                            If .item("01").Capturado Then
                                ' Example: Cap1 = 15 days with SueldoDiario 400 gives Total 6000,
                                ' and DNOM records the 15 days paid.
                                If .item("01").Cap1 <> 0 Then
                                    ' DNOM is assigned, not added to. p_02_SeptimoDia later adds
                                    ' its own days with +=, so this method has to run first or the
                                    ' seventh-day days would be overwritten.
                                    .item("DNOM").Total = .item("01").Cap1
                                    .item("01").Total = mTRABAJADOR.SueldoDiario * .item("01").Cap1
                                Else
                                    ' Cap2 is taken as the full amount, with no day
                                    ' multiplication.
                                    If .item("01").Cap2 <> 0 Then
                                        .item("01").Total = .item("01").Cap2
                                    Else
                                        ' When both Cap1 and Cap2 are zero the concept pays
                                        ' nothing, even though it is marked as captured.
                                        .item("01").Total = 0
                                    End If
                                End If
                            Else
                                ' Cap1 is filled from the DVIG day total in both branches. This
                                ' lets the non-movement path multiply it by the daily wage and
                                ' leaves the days visible on the concept.
                                If gPARAMS02.PagoVigencia = "NO" Then
                                    .item("01").Cap1 = .item("DVIG").Total
                                Else
                                    .item("01").Cap1 = .item("DVIG").Total
                                End If

                                ' A movement inside the period splits the days: DiasMovimiento
                                ' days at the current SueldoDiario and the remaining DVIG days at
                                ' SalarioAnterior.
                                If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                                    'Si el mes tiene 31 dias y tuvo movimiento con trabajador posterior a la quincena 1,
                                    '  se le sumaba un dia de mas a su sueldo

                                    'los fijos el sueldo en el unico periodo que se toma en cuenta es el mensual
                                    '    el periodo quincenal se multiplica para que sea igual al mensual
                                    'lo variables son por periodo actual de acuerdo a los dias trabajados

                                    '* Si el trajajador es quincenal ( periodo quincenal ).
                                    '* la quincena tiene 16 dias.
                                    '* tiene categoria de confianza en el expediente laboral.
                                    '* El trabajador tiene marca de pago en periodo quincena. 
                                    '* y el dia final de pago quincenal es el ultimo dia del mes
                                    'entonces se esta pagando un dia mas al trabajador

                                    'Factor quincenal
                                    Dim Sueldo As Double
                                    Dim Sueldo2 As Double
                                    Dim ajuste As Integer = 0

                                    ' ajuste is 1 only when all five conditions hold. Because the
                                    ' expression uses And rather than AndAlso, every operand is
                                    ' evaluated even after one is false.
                                    ajuste = If(Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mPERIODO.IsMesFin, 1, 0)

                                    ' Example without ajuste: DVIG 15, DiasMovimiento 10,
                                    ' SueldoDiario 500, SalarioAnterior 450 gives 500*10 + 450*5 =
                                    ' 7250.
                                    Sueldo = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - ajuste)
                                    ' DVIG itself is not reduced by ajuste, so the adjusted day
                                    ' moves from the current wage to the previous wage rather than
                                    ' disappearing. Example: DVIG 16, DiasMovimiento 10, ajuste 1
                                    ' gives 500*9 + 450*7 = 7650.
                                    Sueldo2 = mTRABAJADOR.SalarioAnterior * (.item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - ajuste))
                                    .item("01").Total = Sueldo + Sueldo2

                                Else
                                    ' Without a movement, every DVIG day copied into Cap1 is paid
                                    ' at the current daily wage.
                                    .item("01").Total = mTRABAJADOR.SueldoDiario * .item("01").Cap1
                                End If
                            End If

                            .item("01").Exento = 0
                            .item("01").Gravado = .item("01").Total - .item("01").Exento
                            ' PGR1 accumulates with +=, so it holds the sum of every income
                            ' concept processed so far in the period. Calling this method twice
                            ' adds the salary twice.
                            .item("PGR1").Total += .item("01").Total
                        End With
                    End With
                End With
            Catch ex As Exception
                ' The exception is swallowed after the message. Assignments made before the
                ' failure stay in place, and PGR1 may then lack this concept.
                MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' p_01A_HONORARIOS_: Honorarios Gravados
        ''' </summary>
        ''' <remarks>Calcula los honorarios gravados de acuerdo a los importes calculados en el periodo 
        ''' ya esta contemplado en libreria de modulos CLS_CALCULO</remarks>
        Public Function p_01A_Honorarios( _
                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' Here a captured Cap1 is a money amount, not days. Cap2 and Cap3 are not
                        ' consulted.
                        If .item("01A").Capturado Then
                            .item("01A").Total = .item("01A").Cap1
                        Else
                            ' Without capture the full SueldoMensual is used, whatever the number
                            ' of days in the period.
                            .item("01A").Total = mTRABAJADOR.SueldoMensual
                        End If
                        ' PGR1 is updated before Exento and Gravado are set. Only Total feeds it,
                        ' so that order does not change the sum.
                        .item("PGR1").Total += .item("01A").Total
                        .item("01A").Exento = 0
                        .item("01A").Gravado = .item("01A").Total - .item("01A").Exento
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_01A_Honorarios : " & ex.Message)
            End Try
        End Function

        Public Function p_01B_HonorariosAsimilables( _
                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                With mCONCEPTOS
                    ' Total changes only when the concept is captured. Otherwise it keeps whatever
                    ' value it already held, and that value is still added to PGR1 below.
                    If .item("01B").Capturado Then

                        .item("01B").Total = .item("01B").Cap1
                    End If
                    .item("PGR1").Total += .item("01B").Total
                    .item("01B").Exento = 0
                    .item("01B").Gravado = .item("01B").Total - .item("01B").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
            End Try
        End Function

        'Capitulo 002. NUMERALIA SALARIAL
        ' *** SEPTIMO DIA***
        Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                ' The whole method works on the "02" concept. Other concepts are reached through
                ' mCONCEPTOS by name.
                With mCONCEPTOS.item("02")
                    If .Capturado Then
                        ' Cap1 is read as rest days. Example: 2 days at SueldoDiario 400 gives
                        ' 800.
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            ' DNOM is added to, so it collects these days on top of the salary
                            ' days that p_01_Sueldo assigned.
                            mCONCEPTOS.item("DNOM").Total += .Cap1  'd_nomina
                            ' SEPD is overwritten with the captured days so that later vacation
                            ' and bonus calculations read the same count.
                            mCONCEPTOS.item("SEPD").Total = .Cap1   'd_septimo; vacaciones y aguinaldo
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            ' Cap3 is used only when both Cap1 and Cap2 are zero, and it is taken
                            ' as a direct amount.
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If

                        End If
                    Else
                        ' With PagoVigencia "NO" the days come from SEPD.Cap1, otherwise from
                        ' SEPD.Total. The two fields can differ when SEPD was filled by different
                        ' steps.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Cap1 = mCONCEPTOS.item("SEPD").Cap1
                        Else
                            .Cap1 = mCONCEPTOS.item("SEPD").Total
                        End If

                        ' Both non-captured sources are whole days, so the amount is the day count
                        ' times the current daily wage, with no split for salary movements.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    ' This nested With opens the same "02" item again, so the members below still
                    ' refer to it.
                    With mCONCEPTOS.item("02")
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
            End Try
        End Function
        ' *** FALTAS INJUSTIFICADAS***
        Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS.item("02A")
                    ' Absences are deductions. A captured Cap1 gives a negative Total, while Cap2
                    ' and Cap3 are taken exactly as entered, with no sign change.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            ' DIASF keeps the captured absence days so the derived path and later
                            ' steps see the same count.
                            mCONCEPTOS.item("DIASF").Total = .Cap1
                            ' Example: 3 absence days at SueldoDiario 400 give Total -1200.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    Else
                        ' Without capture the days come from DIASF, which must already be filled
                        ' before this method runs.
                        .Cap1 = mCONCEPTOS.item("DIASF").Total
                        ' Either side of the 15-day test produces days times SueldoDiario,
                        ' negated. Example: 15 days at 400 gives -6000.
                        If mCONCEPTOS.item("DIASF").Total >= 15 Then
                            .Total = mCONCEPTOS.item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                        Else
                            .Total = mCONCEPTOS.item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                        End If
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
            End Try
        End Function
        'Capitulo 003. INCAPACIDAD
        '   Incapacidad por enfermedad general
        Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS.item("02B")
                    ' Follows the absence pattern of p_02A_FaltaInjust, with DINCAP holding the
                    ' general-illness incapacity days.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.item("DINCAP").Total = .Cap1
                            ' The captured days are deducted at the current daily wage. Example: 4
                            ' days at 350 gives -1400.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            ' Cap3 is used only when Cap1 and Cap2 are both zero, and neither of
                            ' them is negated.
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    Else
                        ' The derived path depends on DINCAP being filled before this method runs.
                        ' A zero count leaves Total at zero.
                        .Cap1 = mCONCEPTOS.item("DINCAP").Total
                        .Total = mCONCEPTOS.item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02B_IncapEG : " & ex.Message)
            End Try
        End Function
        ' *** INCAPACIDAD MATERNIDAD***
        Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS.item("02C")
                    ' Same absence pattern, with DIASM holding the maternity days.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.item("DIASM").Total = .Cap1
                            ' Maternity days are deducted from pay. Cap2 and Cap3 amounts keep the
                            ' sign they were entered with.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    Else
                        ' DIASM must be filled beforehand. Its days are multiplied by SueldoDiario
                        ' and negated.
                        .Cap1 = mCONCEPTOS.item("DIASM").Total
                        .Total = mCONCEPTOS.item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
            End Try
        End Function

        ' *** INCAPACIDAD RIESGO DE TRABAJO ***
        Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS.item("02D")
                    ' Same absence pattern, with DIAST holding the work-risk incapacity days.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.item("DIAST").Total = .Cap1
                            ' A captured Cap1 also overwrites DIAST, so the captured count
                            ' replaces any count already stored there.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    Else
                        ' Without capture the DIAST days are deducted at the daily wage.
                        .Cap1 = mCONCEPTOS.item("DIAST").Total
                        .Total = mCONCEPTOS.item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02D_IncapRT : " & ex.Message)
            End Try
        End Function
        'Capitulo 004. CONCEPTOS AGRUPADOR DE PERMISOS
        Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS.item("02E")
                    ' Same deduction pattern, with DIASO holding the days for this leave.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.item("DIASO").Total = .Cap1
                            ' Example: 2 days at 500 gives -1000. DIASO keeps the 2.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    Else
                        ' The derived amount is zero when DIASO holds no days.
                        .Cap1 = mCONCEPTOS.item("DIASO").Total
                        .Total = mCONCEPTOS.item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
            End Try
        End Function
        ' *** PERMISO SIN SUELDO***
        Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS.item("02F")
                    ' Unpaid-leave days are deducted through DIASP in the same way.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.item("DIASP").Total = .Cap1
                            ' The captured day count is also written to DIASP so the derived path
                            ' and later steps stay consistent.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    Else
                        ' DIASP has to be filled before this method runs.
                        .Cap1 = mCONCEPTOS.item("DIASP").Total
                        .Total = mCONCEPTOS.item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
            End Try
        End Function
        ' *** RETARDOS***
        Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS.item("02G")
                    ' Late arrivals follow the same deduction pattern, with DIASR counting the
                    ' days charged.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.item("DIASR").Total = .Cap1
                            ' The DIASR value is multiplied by the full daily wage. Example: 1 day
                            ' at 400 gives -400.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    Else
                        ' Without capture DIASR supplies the count, and Cap1 mirrors it for
                        ' display.
                        .Cap1 = mCONCEPTOS.item("DIASR").Total
                        .Total = mCONCEPTOS.item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02G_Retardos : " & ex.Message)
            End Try
        End Function
        ' *** SUSPENCION TEMPORAL***
        Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS.item("02H")
                    ' Temporary-suspension days are deducted through DIASS in the same way.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.item("DIASS").Total = .Cap1
                            ' Example: 5 days at 300 gives -1500, and DIASS records the 5.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    Else
                        ' DIASS has to be filled before this method runs.
                        .Cap1 = mCONCEPTOS.item("DIASS").Total
                        .Total = mCONCEPTOS.item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02H_Suspendido : " & ex.Message)
            End Try
        End Function
        ' *** PERMISO SINDICAL***
        Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                ' Unlike the absence concepts above, this concept adds to pay. Cap2 and Cap3 still
                ' apply only when Cap1 is zero and are taken as entered.
                With mCONCEPTOS.item("02I")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.item("DIASC").Total = .Cap1
                            ' The captured day path keeps the amount positive, as the derived
                            ' path does, so the days are paid.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    Else
                        .Cap1 = mCONCEPTOS.item("DIASC").Total
                        ' On the derived path the amount stays positive, so the DIASC days are
                        ' paid. The captured Cap1 path above pays them the same way.
                        .Total = mCONCEPTOS.item("DIASC").Total * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
            End Try
        End Function

        Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                With mCONCEPTOS.item("02P")
                    ' Here a captured Cap1 is used directly as the amount, not as days, and Cap2
                    ' and Cap3 are never consulted.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            ' A captured concept whose Cap1 is zero pays nothing.
                            .Total = 0
                        End If
                    Else
                        ' Without capture the days come from DPXP and are paid as a positive
                        ' amount. Example: 5 days at 400 gives 2000.
                        .Cap1 = mCONCEPTOS.item("DPXP").Total

                        .Total = mCONCEPTOS.item("DPXP").Total * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
            End Try


        End Function

        ' *** DESCANSO POR VACACION DE ANTERIOR***
        Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS.item("02J")
                    ' Rest days for earlier vacation follow the deduction pattern, with DIASX
                    ' holding the days.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.item("DIASX").Total = .Cap1
                            ' Example: 6 days at 400 gives -2400, and DIASX records the 6.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    Else
                        ' DIASX has to be filled before this method runs.
                        .Cap1 = mCONCEPTOS.item("DIASX").Total
                        .Total = mCONCEPTOS.item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
            End Try
        End Function
        'Capitulo 005. COMISIONES
        Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    ' There is no Capturado check, so the first non-zero of Cap1, Cap2 or Cap3
                    ' wins. When all three are zero, Total keeps its previous value.
                    If .item("03").Cap1 <> 0 Then
                        .item("03").Total = .item("03").Cap1
                    ElseIf .item("03").Cap2 <> 0 Then
                        'Primera y Segunda comision
                        .item("03").Total = .item("03").Cap2
                    ElseIf .item("03").Cap3 <> 0 Then
                        'Segunda comision
                        .item("03").Total = .item("03").Cap3
                    End If
                    ' The commission amount, or the unchanged previous Total, goes into the PGR1
                    ' income total.
                    .item("PGR1").Total += .item("03").Total
                    .item("03").Exento = 0
                    .item("03").Gravado = .item("03").Total - .item("03").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
            End Try
        End Function

        ' *** CUARTOS EXTRAS***
        Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Dim mTable As New Data.DataTable
            Dim mRow As DataRow

            Try
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            Dim COSTO_TOTAL_ As Double = 0
                            Dim TOTAL_CUARTOS_ As Integer = 0
                            ' Total is reset first so that an empty or missing lookup leaves 0
                            ' rather than a stale amount.
                            .item("04").Total = 0
                            If .item("04").Capturado Then
                                ' Captured Cap1 is a room count priced at gPARAMS02.CuartosExtras,
                                ' and Cap2 is added as an extra amount. Example: 3 rooms at 250
                                ' plus Cap2 100 gives 850.
                                .item("04").Total = .item("04").Cap1 * gPARAMS02.CuartosExtras
                                .item("04").Total += .item("04").Cap2
                            Else

                                ' The lookup receives the trimmed company and worker keys, the
                                ' period dates, the unit price and the upper-cased form key. Its
                                ' first row supplies the cost and the count.
                                mTable = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, _
                                                                          mTRABAJADOR.Clave.Trim, _
                                                                          mPERIODO.FechaInicial, _
                                                                          mPERIODO.FechaFinal, _
                                                                          gPARAMS02.CuartosExtras, _
                                                                          gPARAMS02.ClaveFormulario.ToUpper.Trim)

                                ' A Nothing result leaves Cap1 unchanged and Total at the 0 set
                                ' above.
                                If Not mTable Is Nothing Then
                                    ' A table with no rows still writes Cap1 = 0 and Total = 0
                                    ' below, because the defaults stay at zero.
                                    If mTable.Rows.Count > 0 Then
                                        mRow = mTable.Rows(0)
                                        ' Null database columns become 0, and only the first row
                                        ' is read. Any further rows are ignored.
                                        COSTO_TOTAL_ = CType(IIf(Not IsDBNull(mRow("COSTO_TOTAL")), mRow("COSTO_TOTAL"), 0), Double)
                                        TOTAL_CUARTOS_ = CType(IIf(Not IsDBNull(mRow("TOTAL_CUARTOS")), mRow("TOTAL_CUARTOS"), 0), Integer)
                                    End If
                                    .item("04").Cap1 = TOTAL_CUARTOS_
                                    .item("04").Total = COSTO_TOTAL_
                                End If
                            End If
                            ' The extra-rooms amount joins the PGR1 income total whether it was
                            ' captured or looked up.
                            .item("PGR1").Total += .item("04").Total
                            .item("04").Exento = 0
                            .item("04").Gravado = .item("04").Total - .item("04").Exento
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
            End Try

        End Function


    End Class
End Namespace
