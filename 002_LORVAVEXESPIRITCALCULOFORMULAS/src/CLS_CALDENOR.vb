' Computes one employee's payroll concepts for a period. Each method fills the Total, Exento and
' Gravado of one entry in the concept collection, looked up by its code. If the concept was
' captured by hand, its Cap1, Cap2 or Cap3 field decides the amount; otherwise the amount comes
' from day counters held in other entries (DVIG, SEPD, DIASF, DINCAP and similar) times the
' worker's daily salary. The methods share state only through that collection: some read or write
' the day counters, and salary, fees, commissions and extra rooms are added into the PGR1
' accumulator, so the caller must run them in an order where the counters they read are already
' filled. Every method sets Exento to zero, so Gravado always equals Total, and each one catches
' its own exceptions and shows them in a message box instead of passing them on.
Imports System.Windows.Forms

Partial Public Class CLS_CALDENOR
#Region "ATRIBUTES"
    Implements I_FORMULARIO
    Private OPERACION As String
#End Region
    ''' <summary>
    ''' Base salary for the period. A hand-captured Cap1 is read as a number of days and Cap2 as an
    ''' amount. Otherwise the days come from DVIG, and they are split between the current and the
    ''' previous daily salary when the worker has a movement inside the period dates.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured path: Cap1 wins over Cap2. If both are zero the salary is zero for
                    ' this period.
                    If mCONCEPTOS("01").Capturado Then
                        If mCONCEPTOS("01").Cap1 <> 0 Then
                            ' DNOM is assigned here, not added to. p_02_SeptimoDia adds its own
                            ' days to DNOM, so this method must run before it, or those days are
                            ' lost.
                            mCONCEPTOS("DNOM").Total = mCONCEPTOS("01").Cap1
                            ' Example: Cap1 = 15 days and SueldoDiario = 300 give Total = 4500,
                            ' and DNOM becomes 15.
                            mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1
                        ElseIf mCONCEPTOS("01").Cap2 <> 0 Then
                            'aumento de sueldo sin importar la fecha de inicio
                            mCONCEPTOS("01").Total = mCONCEPTOS("01").Cap2
                        Else
                            mCONCEPTOS("01").Total = 0
                        End If
                    Else
                        ' Non-captured path: the paid day count is copied from the DVIG concept's
                        ' Total, so DVIG must already be computed before this method runs.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            'dias trabajados o dvig
                            mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total
                        Else
                            mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total
                        End If
                        Dim auxSueldo As Double
                        Dim auxSueldoAnterior As Double
                        Dim Ajuste As Integer
                        ' When the worker has a movement between the period's start and end dates,
                        ' the pay is split: DiasMovimiento days at SueldoDiario and the rest of
                        ' the DVIG days at SalarioAnterior, so the total number of days paid stays
                        ' equal to DVIG.
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                            Ajuste = 0

                            'PAGO CONFIANZA A=1
                            If (Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C") _
                                                And gPARAMS02.PagoConfianza = True And mPERIODO.IsMesFin Then
                                ' One day moves from the current-salary portion to the
                                ' previous-salary portion only when all of these hold: the period
                                ' category starts with "Q", the period has 16 days, the worker's
                                ' CategoriaFactor is "C", PagoConfianza is enabled and the period
                                ' closes a month.
                                Ajuste = 1
                            End If
                            ' Example with no adjustment: DVIG = 15, DiasMovimiento = 6,
                            ' SueldoDiario = 400 and SalarioAnterior = 350 give 6 × 400 = 2400
                            ' plus 9 × 350 = 3150, so Total = 5550. With Ajuste = 1 and DVIG = 16,
                            ' the split becomes 5 new days and 11 old days.
                            auxSueldo = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - Ajuste)
                            auxSueldoAnterior = mTRABAJADOR.SalarioAnterior * (mCONCEPTOS("DVIG").Total - (mTRABAJADOR.DiasMovimiento - Ajuste))
                            mCONCEPTOS("01").Total = auxSueldo + auxSueldoAnterior
                        Else
                            ' No movement in the period: every DVIG day is paid at the current
                            ' daily salary.
                            mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1
                        End If
                    End If
                    mCONCEPTOS("01").Exento = 0
                    ' Exento is set to zero first, so Gravado is the full Total.
                    mCONCEPTOS("01").Gravado = mCONCEPTOS("01").Total - (mCONCEPTOS("01").Exento)

                    ' PGR1 is only ever added to in this class and never reset here. Running this
                    ' method twice in one calculation pass counts the salary twice, so the caller
                    ' must clear PGR1 before the pass.
                    With mCONCEPTOS("PGR1")
                        .Total += mCONCEPTOS("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is swallowed. Any concept fields already written before the failure,
            ' such as DNOM, keep their new values, while the rest keep their old ones.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fees concept. A captured Cap1 is taken as the amount; otherwise the full monthly salary is
    ''' paid, no matter how many days the period has.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS("01A").Capturado Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1
                    Else
                        mCONCEPTOS("01A").Total = .SueldoMensual
                    End If
                    ' Added to PGR1 right after Total is known. Exento and Gravado do not take
                    ' part in the accumulation, so this order has no effect on them.
                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("01A").Total
                    mCONCEPTOS("01A").Exento = 0

                    mCONCEPTOS("01A").Gravado = mCONCEPTOS("01A").Total - mCONCEPTOS("01A").Exento
                End With
            End With
        Catch ex As Exception
            ' Errors are only reported. The concept keeps whatever Total was set before the
            ' failure.
            MessageBox.Show("p_01A_Honorarios : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Assimilated fees are set only from a captured Cap1. When the concept is not captured, Total
    ''' keeps whatever value it already had, and this method adds nothing to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("01B").Capturado Then
                    mCONCEPTOS("01B").Total = mCONCEPTOS("01B").Cap1
                End If
                mCONCEPTOS("01B").Exento = 0
                ' With Exento at zero, Gravado mirrors Total, including a Total that was carried
                ' over unchanged.
                mCONCEPTOS("01B").Gravado = mCONCEPTOS("01B").Total - mCONCEPTOS("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Seventh-day pay. A captured Cap1 is days paid at the daily salary; Cap2 and Cap3 are
    ''' amounts, checked in that order. Otherwise the days come from the SEPD concept.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Example: Cap1 = 1 day with SueldoDiario = 300 gives Total = 300. These
                        ' days are added on top of the DNOM days that p_01_Sueldo assigned.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("DNOM").Total += .Cap1
                        'GUARDO LOS DIAS PAGADOS PARA EDITAR A SUELDO
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ' Cap2 is checked only when Cap1 is zero, and Cap3 only when both are zero.
                    ' The first non-zero field decides the amount.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The PagoVigencia parameter picks the day source: "NO" reads SEPD's Cap1, and
                    ' any other value reads SEPD's Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        'dias trabajados o dvig
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    ' The chosen day count is stored back in Cap1 before Total is computed, so the
                    ' captured and derived paths leave the same fields filled.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch ex As Exception
            ' Reports the failure with the method's name. Nothing is thrown back to the caller.
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unjustified absences as a deduction. Day-based totals are negated, and a captured day count
    ''' is also written into the DIASF counter.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' Example: Cap1 = 2 days at SueldoDiario = 300 gives Total = -600, and
                        ' DIASF becomes 2. Amounts from Cap2 or Cap3 are used with the sign they
                        ' were entered with.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Non-captured path: Cap1 is filled from DIASF, so the shown day count matches
                    ' the deduction.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If
                .Exento = 0
                ' Gravado carries the negative Total, which lowers the taxable base.
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sickness incapacity deduction, kept in step with the DINCAP day counter. It follows the same
    ''' captured and derived rules as the absence deduction.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' A captured day count also overwrites DINCAP, so any later reader of
                        ' DINCAP sees the days entered here.
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    ' Example: DINCAP = 3 and SueldoDiario = 250 give Total = -750.
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Maternity incapacity deduction, tied to the DIASM day counter in both directions: captured
    ''' days are written to it, and derived days are read from it.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        ' Days are negated into a deduction. For example, 7 days at 200 give
                        ' -1400.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    ' If DIASM is zero or unset, Total is zero and no deduction is made.
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Work-risk incapacity deduction, using the DIAST day counter with the same capture precedence
    ''' of Cap1, then Cap2, then Cap3.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        ' Example: Cap1 = 4 at SueldoDiario = 300 gives -1200, and DIAST becomes
                        ' 4.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    ' The derived path multiplies DIAST days by the daily salary and negates the
                    ' result.
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Solidarity leave deduction, paired with the DIASO day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        ' A captured day count is stored in DIASO before the negative amount is
                        ' computed, so both fields reflect the same entry.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    ' Derived from DIASO. For example, 1 day at 300 gives -300.
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unpaid leave deduction, paired with the DIASP day counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        ' Captured days: 2 days at 300 give -600, and DIASP becomes 2.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    ' Derived days come from DIASP's Total, which must already be filled for a
                    ' non-zero deduction.
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Late-arrival deduction, counted in whole days through the DIASR counter.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        ' Each captured unit costs one full daily salary. For example, Cap1 = 1 at
                        ' 300 gives -300.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    ' Derived path: DIASR units times the daily salary, negated.
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Suspension deduction, paired with the DIASS day counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        ' Captured days overwrite DIASS. For example, 3 days at 300 give -900.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    ' Derived from DIASS with the same day-times-daily-salary formula, negated.
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paid-leave concept, paired with the DIASC day counter. A captured Cap1 writes DIASC and is
    ''' priced at the daily salary.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The derived path copies DIASC into Cap1 so the shown day count matches the
                    ' amount.
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paternity leave. Unlike the other leave concepts, a captured Cap1 is taken directly as an
    ''' amount rather than as days, and Cap2 and Cap3 are ignored.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Derived path: the DPXP days are stored in Cap1 and paid at the daily salary
                    ' as a positive amount. For example, 5 days at 300 give 1500.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction for rest days during vacations, paired with the DIASX day counter.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        ' Captured days overwrite DIASX. For example, 2 days at 300 give -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    ' Derived from DIASX, negated like the other day-based deductions.
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Commissions. There is no Capturado check: the first non-zero field among Cap1, Cap2 and Cap3
    ''' becomes Total. When all three are zero, Total keeps its previous value and that value is
    ''' still added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' Added into the PGR1 accumulator, as the salary, fees and extra-room concepts
                ' are.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Extra rooms. Captured values are priced with the CuartosExtras rate parameter; otherwise the
    ''' room count and cost come from a lookup for this worker and period.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim Costo_Cuarto As Double = 0
                    Dim Cuartos_Extras As Integer = 0
                    Dim DT As New DataTable
                    With mPERIODO

                        ' Total is reset first, so a lookup that returns Nothing leaves the
                        ' concept at zero instead of a stale amount.
                        mCONCEPTOS("04").Total = 0
                        'capturada?..
                        If mCONCEPTOS("04").Capturado Then
                            ' Example: Cap1 = 3 rooms at a CuartosExtras rate of 50, plus Cap2 =
                            ' 20 as an extra amount, gives Total = 170.
                            mCONCEPTOS("04").Total = mCONCEPTOS("04").Cap1 * gPARAMS02.CuartosExtras
                            mCONCEPTOS("04").Total += mCONCEPTOS("04").Cap2
                        Else
                            ' Keys are trimmed and the form key is upper-cased before the lookup.
                            ' The period dates bound the rooms counted, and the same rate
                            ' parameter is passed along.
                            DT = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim,
                                                             mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial,
                                                             mPERIODO.FechaFinal,
                                                             gPARAMS02.CuartosExtras,
                                                             gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            If Not DT Is Nothing Then
                                ' Only the first row is read. If the table has no rows, the zero
                                ' defaults below set both Cap1 and Total to zero.
                                If DT.Rows.Count > 0 Then
                                    With DT.Rows(0)
                                        ' DBNull columns fall back to 0, so a row with missing
                                        ' values gives no cost and no rooms.
                                        Costo_Cuarto = IIf(Not IsDBNull(.Item("COSTO_TOTAL")), .Item("COSTO_TOTAL"), 0)
                                        Cuartos_Extras = IIf(Not IsDBNull(.Item("TOTAL_CUARTOS")), .Item("TOTAL_CUARTOS"), 0)
                                    End With
                                End If
                                ' Cap1 records the looked-up room count, so the derived result
                                ' shows the same count a hand capture would hold.
                                mCONCEPTOS("04").Cap1 = Cuartos_Extras
                                mCONCEPTOS("04").Total = Costo_Cuarto
                            End If
                        End If
                    End With
                    ' Runs on both paths and adds the final Total into PGR1.
                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("04").Total
                    mCONCEPTOS("04").Exento = 0

                    mCONCEPTOS("04").Gravado = mCONCEPTOS("04").Total - mCONCEPTOS("04").Exento
                End With
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, and Total keeps the zero set at the start
            ' unless it was assigned before the failure.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try
    End Function
End Class
