' Computes payroll concepts for one worker and period, such as base salary, fee payments,
' seventh-day pay, absence and leave deductions, commissions and extra quarters. Every method
' reads and writes the same concept collection, keyed by concept code, and sets each concept's
' Total, Exento and Gravado. Each method takes the captured values (Cap1, Cap2, Cap3) when
' Capturado is set, and otherwise derives them from day counters that other concepts hold, such as
' DVIG, SEPD or DIASF. Several methods add their Total into the PGR1 accumulator, so they must run
' once per calculation or that sum counts twice. Exceptions are shown in a message box and then
' swallowed.
Imports Procesos.Nomina

Partial Public Class CLS_CRYSTAL_NAR
    Implements I_FORMULARIO

    Private OPERACION As String


    ''' <summary>
    ''' Computes the base salary (concept 01) and adds it to PGR1. When Cap1 is captured, it also
    ''' sets DNOM's days by assignment, not addition. So this method must run before
    ''' p_02_SeptimoDia, which adds to DNOM; running it later would drop those seventh-day days.
    ''' </summary>
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim ANUALES = mCONCEPTOS
            Dim CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO
                Dim TRABAJADOR = mTRABAJADOR
                Dim PERIODO = mPERIODO

                ' When captured, Cap1 means days and is priced at the daily salary. Otherwise Cap2
                ' is a fixed amount taken as entered. If both are zero, the concept pays nothing.
                If .ITEM("01").Capturado = True Then
                    If .Item("01").Cap1 <> 0 Then
                        .Item("DNOM").Total = .Item("01").Cap1
                        .Item("01").Total = TRABAJADOR.SueldoDiario * .Item("01").Cap1
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Item("01").Cap1 = .Item("DVIG").Total
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                    End If

                    ' On the uncaptured path, Cap1 ends up holding the period's effective days
                    ' from DVIG Total. The path without a movement multiplies that by the daily
                    ' salary.
                    Dim SUELDO_PERIODO_ANTERIOR As Double = 0
                    Dim IMPORTE_SUELDO_ACTUAL As Double = 0
                    Dim IMPORTE_SUELDO_ANTERIOR As Double = 0


                    ' A salary movement inside the period splits the days. DiasMovimiento days are
                    ' paid at the new SueldoDiario, and the rest of the DVIG days are paid at
                    ' SalarioAnterior.
                    If TRABAJADOR.MovimientoEnPeriodoActual(TRABAJADOR, PERIODO.FechaInicial, PERIODO.FechaFinal) = True Then

                        Dim D_DIAS_DE_ANTIG As Integer = 0
                        ' Takes one day off the new-salary days only when all of these hold: the
                        ' period category starts with Q, the period has 16 days, the worker's
                        ' CategoriaFactor is C, PagoConfianza is on, and the period ends the
                        ' month. Those rules use And, so every test is evaluated.
                        If Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.Dias = 16 And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And PERIODO.IsMesFin Then
                            D_DIAS_DE_ANTIG = 1
                        End If


                        ' Example: SueldoDiario 500, SalarioAnterior 450, DVIG 15 and
                        ' DiasMovimiento 5 give 500*5 + 450*(15-5) = 2500 + 4500 = 7000. With the
                        ' one-day adjustment on a 16-day period, the split is 500*4 + 450*12.
                        IMPORTE_SUELDO_ACTUAL = (TRABAJADOR.SueldoDiario * (TRABAJADOR.DiasMovimiento - D_DIAS_DE_ANTIG))
                        IMPORTE_SUELDO_ANTERIOR = TRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - (TRABAJADOR.DiasMovimiento - D_DIAS_DE_ANTIG))
                        .Item("01").Total = IMPORTE_SUELDO_ACTUAL + IMPORTE_SUELDO_ANTERIOR

                    Else
                        .Item("01").Total = TRABAJADOR.SueldoDiario * .Item("01").Cap1
                    End If
                End If

                ' Exento is zero, so the whole salary Total becomes Gravado.
                .Item("01").Exento = 0

                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                'TRANCE PERIODICO PGR1: TOTAL DE PERCEPCIONES GRAVADAS 
                CONCEPTO = .Item("PGR1")
                ' PGR1 is a running total that several methods add to. Because this adds instead
                ' of assigning, calling the method twice in one calculation counts the salary
                ' twice.
                CONCEPTO.Total += .Item("01").Total


            End With

        Catch ex As Exception
            ' Any exception, such as one from a concept lookup, is shown and swallowed. Changes
            ' made before the failure remain in the collection, and later steps such as the PGR1
            ' addition are skipped.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Fee payment (concept 01A). When captured, Cap1 is used as an amount, not as days. Otherwise
    ''' the worker's monthly salary is paid whole, whatever the number of days in the period.
    ''' </summary>
    Public Function p_01A_Honorarios(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim ANUALES = mCONCEPTOS
            Dim CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO
                Dim TRABAJADOR = mTRABAJADOR
                Dim PERIODO = mPERIODO

                If .Item("01A").Capturado = True Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = TRABAJADOR.SueldoMensual
                End If

                ' PGR1 takes Total before Exento and Gravado are set. The order does not matter,
                ' because only Total feeds the sum.
                CONCEPTO = .Item("PGR1")
                CONCEPTO.Total += .Item("01A").Total

                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Fees treated as salary (concept 01B) come only from a captured Cap1 amount. When not
    ''' captured, Total keeps whatever value the concept already held, and that value is still added
    ''' to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim ANUALES = mCONCEPTOS
            Dim CONCEPTOS = mCONCEPTOS
            With CONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO


                If .Item("01B").Capturado = True Then
                    .Item("01B").Total = .Item("01B").Cap1

                End If

                CONCEPTO = .Item("PGR1")
                CONCEPTO.Total += .Item("01B").Total

                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay (concept 02). It writes SEPD and adds to DNOM when days are captured. Unlike
    ''' the salary methods, it does not add to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS("02")
                If .Capturado = True Then
                    ' Captured Cap1 is days: it is priced at the daily salary, added to DNOM and
                    ' stored in SEPD. Captured Cap2 or Cap3 is an amount taken as entered, checked
                    ' in that order.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The uncaptured source depends on PagoVigencia. When it is NO, the days come
                    ' from SEPD's Cap1; otherwise they come from SEPD's Total. Example: 2 days at
                    ' a daily salary of 300 give 600.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Unexcused absences (concept 02A) are a deduction. Captured Cap1 days are written to DIASF,
    ''' and Total becomes negative days times the daily salary.
    ''' </summary>
    Public Function p_02A_FaltaInjust(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS("02A")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' Example: Cap1 = 2 with SueldoDiario 300 gives Total -600, and Gravado is
                        ' also -600. Cap2 and Cap3 amounts below are used with their entered sign,
                        ' without this sign change.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the days come from DIASF Total and are copied into Cap1,
                    ' so the stored concept shows the days it was priced with. Both branches below
                    ' give the same negative amount.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * (-1)
                    Else
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * (-1)
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Incapacity for general illness (concept 02B) follows the same pattern as 02A, using the
    ''' DINCAP counter: Cap1 days give a negative Total, and Cap2 or Cap3 amounts are taken as
    ''' entered.
    ''' </summary>
    Public Function p_02B_IncapEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS("02B")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The uncaptured path reads DINCAP, so that counter must be filled before this
                    ' runs, or the deduction is computed from whatever DINCAP holds.
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Maternity incapacity (concept 02C) uses the DIASM counter and turns days into a negative
    ''' Total, like the other absence concepts.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS("02C")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Work-risk incapacity (concept 02D) uses the DIAST counter. Example: DIAST = 3 with a daily
    ''' salary of 250 gives Total -750.
    ''' </summary>
    Public Function p_02D_IncapRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS("02D")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Solidarity leave (concept 02E) deducts days kept in DIASO at the daily salary, with a
    ''' negative sign.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS("02E")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Unpaid leave (concept 02F) deducts days kept in DIASP at the daily salary, with a negative
    ''' sign.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Late arrivals (concept 02G) are counted in days through DIASR and deducted at the full daily
    ''' salary, with a negative sign.
    ''' </summary>
    Public Function p_02G_Retardos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS("02G")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Suspension (concept 02H) deducts days kept in DIASS at the daily salary, with a negative
    ''' sign.
    ''' </summary>
    Public Function p_02H_Suspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Paid leave (concept 02I) uses the DIASC counter. Unlike the absence deductions, Total stays
    ''' positive: days times the daily salary. None of the 02-series methods adds to PGR1.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS("02I")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave (concept 02P). When captured, Cap1 is an amount used as entered, not days.
    ''' Otherwise the days come from DPXP and are priced at the daily salary.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS("02P")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then

                        .Total = .Cap1

                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total

                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Rest taken as vacation (concept 02J) deducts days kept in DIASX at the daily salary, with a
    ''' negative sign.
    ''' </summary>
    Public Function p_02J_DescansoXVac(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS("02J")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Commissions (concept 03) come from the first non-zero of Cap1, Cap2 or Cap3, whether or not
    ''' Capturado is set. If all three are zero, Total keeps its prior value, which still goes into
    ''' PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim ANUALES = mCONCEPTOS
            Dim CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO

                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                'TRANCE PERIODICO PGR1: TOTAL DE PERCEPCIONES GRAVADAS 
                CONCEPTO = .Item("PGR1")
                CONCEPTO.Total += .Item("03").Total

                .Item("03").Exento = 0

                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Extra quarters (concept 04). The amount is either captured or read from a calculation query
    ''' over the period, and it is added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try



            Dim ANUALES = mCONCEPTOS
            Dim CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
                Dim TRABAJADOR = mTRABAJADOR
                Dim PERIODO = mPERIODO
                'PRIMERO VALIDMAOS SI ESTA CAPTURADO PARA USAR EL IMPORTE O EL TOTAL DE DIAS
                Dim TOTAL As Double = 0
                Dim TOTAL_CUARTOS As Integer = 0
                Dim D_IMPORTE_NOMINA As Double

                ' Total is reset first, so a query that returns Nothing leaves the concept at zero
                ' instead of a stale amount.
                .Item("04").Total = 0


                'BONO PRENOMINA

                If .Item("04").Capturado = True Then
                    ' Captured Cap1 is a count priced at the gPARAMS02.CuartosExtras rate, and
                    ' Cap2 is an extra amount added on top. Example: 3 * 50 + 20 = 170.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else

                    Dim DT_CUARTOS As New DataTable
                    ' The query receives the trimmed company and worker keys, the period dates,
                    ' the same rate, and the upper-cased form key. It returns the cost and the
                    ' count of quarters.
                    DT_CUARTOS = CLS_CALCULO.CalculoCuartosExtras(TRABAJADOR.ClaveCompania.Trim, TRABAJADOR.Clave.Trim, PERIODO.FechaInicial, PERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    If Not DT_CUARTOS Is Nothing Then


                        ' Only the first row is read, and DBNull fields become 0. With no rows,
                        ' both locals stay 0, so Cap1 and Total are set to 0.
                        If DT_CUARTOS.Rows.Count > 0 Then
                            Dim DR As DataRow = DT_CUARTOS.Rows(0)

                            D_IMPORTE_NOMINA = IIf(Not IsDBNull(DR("COSTO_TOTAL")), DR("COSTO_TOTAL"), 0)
                            TOTAL_CUARTOS = IIf(Not IsDBNull(DR("TOTAL_CUARTOS")), DR("TOTAL_CUARTOS"), 0)
                        End If
                        ' Cap1 stores the count of quarters from the query so the concept shows
                        ' how its amount was reached. When the table is Nothing, Cap1 keeps its
                        ' earlier value.
                        .Item("04").Cap1 = TOTAL_CUARTOS
                        .Item("04").Total = D_IMPORTE_NOMINA
                    End If


                End If


                'TRANCE PERIODICO PGR1: TOTAL DE PERCEPCIONES GRAVADAS 
                Dim CONCEPTO = .Item("PGR1")
                ' Adds the extra-quarters amount into the shared PGR1 total. Zero is added when
                ' nothing was captured and the query found nothing.
                CONCEPTO.Total += .Item("04").Total

                .Item("04").Exento = 0

                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message())
        End Try
    End Function

End Class
