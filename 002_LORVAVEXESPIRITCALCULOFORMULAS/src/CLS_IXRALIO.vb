' Computes a worker's payroll earnings and day-based deductions, one function per concept code, by
' changing entries of the concepts collection passed in. Each function follows the same pattern.
' When the concept was captured by hand, the first nonzero of Cap1 (usually days times the daily
' salary), Cap2 or Cap3 (usually amounts) sets Total. Otherwise Cap1 is filled from a counter
' concept such as DNOM, DVIG, SEPD or DIASF and priced at SueldoDiario. Captured day counts are
' written back into those counters, and p_02 adds to DNOM, which p_01 reads, so the order in which
' the functions are called changes the results. p_01 and p_03 through p_07 add their Total into
' the running PGR1 total, every function sets Exento to zero, and each function catches its own
' errors, shows them in a message box and leaves earlier writes in place.
Imports Minetra.Logica
Imports System.Windows.Forms

Partial Public Class CLS_IXRALIO

    Implements I_FORMULARIO
    Private OPERACION As String


#Region "SUELDO"
    ''' <summary>
    ''' Prices the base salary concept 01. The return value is never assigned, so results reach the
    ''' caller only through the changed entries of mCONCEPTOS.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try


            With mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO

                ' A captured concept is priced from its own capture fields, and the day counters
                ' are ignored.
                If CONCEPTOS.Item("01").Capturado Then

                    ' Cap1 is a day count: it is recorded in DNOM and priced at the current daily
                    ' salary, e.g. 7 days at 200 gives 1400.
                    If CONCEPTOS.Item("01").Cap1 <> 0 Then
                        CONCEPTOS.Item("DNOM").Total = CONCEPTOS("01").Cap1
                        CONCEPTOS.Item("01").Total = .SueldoDiario * CONCEPTOS.Item("01").Cap1

                    ElseIf CONCEPTOS.Item("01").Cap2 <> 0 Then
                        ' With Cap1 at zero, Cap2 is taken as a ready-made amount.
                        CONCEPTOS.Item("01").Total = CONCEPTOS.Item("01").Cap2

                    Else
                        ' All captures at zero means no salary is paid for this period.
                        CONCEPTOS.Item("01").Total = 0

                    End If

                Else

                    ' Not captured: the days come from DNOM when the PagoVigencia parameter is
                    ' "NO", otherwise from DVIG, and are kept in Cap1 so the capture fields show
                    ' the days used.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        CONCEPTOS.Item("01").Cap1 = CONCEPTOS("DNOM").Total
                    Else
                        CONCEPTOS.Item("01").Cap1 = CONCEPTOS("DVIG").Total
                    End If

                    'BAJAS-Ingreso a destiempo
                    If .MovimientoEnPeriodoActual(mTRABAJADOR, PERIODO.FechaInicial, PERIODO.FechaFinal) Then
                        'AS utilizo en caso de bajas y al mismo tiempo
                        'hubiesen modificado el sueldo del trabajador
                        Dim idx As Integer = 0

                        ' A movement in this period splits the days: DiasMovimiento at the current
                        ' daily salary and the rest of DVIG at SalarioAnterior, e.g. 5 days at 300
                        ' plus (15 - 5) at 250 gives 1500 + 2500 = 4000. This branch uses DVIG
                        ' whatever PagoVigencia says, and the Cap1 just set is not used.
                        Dim sueldoNUEVO As Double = .SueldoDiario * .DiasMovimiento

                        Dim sueldoANTERIOR As Double = .SalarioAnterior * (CONCEPTOS.Item("DVIG").Total - .DiasMovimiento)

                        CONCEPTOS.Item("01").Total = sueldoNUEVO + sueldoANTERIOR

                    Else
                        ' No movement: the days in Cap1 times the current daily salary.
                        CONCEPTOS.Item("01").Total = .SueldoDiario * CONCEPTOS.Item("01").Cap1

                    End If
                End If

                ' Exento is fixed at 0, so the whole salary is taxable and Gravado equals Total.
                CONCEPTOS.Item("01").Exento = 0
                CONCEPTOS.Item("01").Gravado = CONCEPTOS.Item("01").Total - CONCEPTOS.Item("01").Exento
                ' PGR1 is only ever incremented in this file and never reset here, so its value
                ' depends on it being cleared before the first contribution for a worker.
                CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01").Total

            End With

        Catch eX As Exception

            ' Any exception is shown to the user and swallowed, and whatever was written to the
            ' collection before the failure stays there.
            MessageBox.Show("p_01_SUELDO_ : " & eX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Prices concept 02 by days at the daily salary. When captured by days, it also feeds the DNOM
    ''' and SEPD counters.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02")
                If .Capturado Then

                    ' A captured day count is priced at SueldoDiario, added to DNOM and copied
                    ' into SEPD.Total. p_01 reads DNOM when PagoVigencia is "NO", so it only sees
                    ' these days if it runs after this function.
                    If .Cap1 <> 0 Then

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("DNOM").Total += .Cap1

                        mCONCEPTOS("SEPD").Total = .Cap1

                    ' Cap2 and Cap3 are amounts taken as entered, and the first nonzero one wins.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    Else
                        .Total = 0

                    End If

                Else
                    ' Uncaptured: with PagoVigencia "NO" the days come from SEPD.Cap1, otherwise
                    ' from SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                End If

                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With

        Catch eX As Exception

            MessageBox.Show("p_02_SeptimoDia : " & eX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Deduction for concept 02A: Cap1 days are priced with a minus sign, so they subtract when
    ''' totals are summed. p_02B to p_02F, p_02H and p_02J repeat this shape with their own
    ''' counters: DINCAP, DIASM, DIAST, DIASO, DIASP, DIASS and DIASX.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02A")

                If .Capturado Then

                    ' Captured days are recorded in DIASF and charged at the daily salary with a
                    ' minus sign, e.g. 2 days at 300 gives -600.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                    ' Cap2 and Cap3 are stored as entered, so their sign is whatever was captured;
                    ' they are not negated like Cap1.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    Else
                        .Total = 0

                    End If

                Else
                    ' Uncaptured: whatever DIASF.Total holds is copied into Cap1 and negated into
                    ' Total.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * (-1)

                End If

                ' Deductions are marked fully taxable too, so Gravado is negative as well.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch eX As Exception

            MessageBox.Show("p_02A_FaltaInjust : " & eX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same rule as p_02A, with the day counter DINCAP.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02B")

                If .Capturado Then

                    If .Cap1 <> 0 Then
                        ' DINCAP keeps the captured days, so any later uncaptured pass reads the
                        ' same count.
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
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    ' Negative as well, e.g. DINCAP 3 at 250 gives -750.
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * (-1)

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch eX As Exception

            MessageBox.Show("p_02B_IncapEG : " & eX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same rule as p_02A, with the day counter DIASM.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02C")

                If .Capturado Then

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
                    ' e.g. DIASM 4 at 300 gives -1200.
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * (-1)

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch eX As Exception

            MessageBox.Show("p_02C_IncapMaternidad : " & eX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same rule as p_02A, with the day counter DIAST.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02D")

                If .Capturado Then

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
                    ' The counter is read as is: DIAST at zero yields a zero deduction.
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * (-1)

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch eX As Exception

            MessageBox.Show("p_02D_IncapRT : " & eX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same rule as p_02A, with the day counter DIASO.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02E")

                If .Capturado Then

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

        Catch eX As Exception

            MessageBox.Show("p_02E_PermisoSolidario : " & eX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same rule as p_02A, with the day counter DIASP.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02F")

                If .Capturado Then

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

        Catch eX As Exception

            MessageBox.Show("p_02F_PermisoSSueldo : " & eX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same rule as p_02A with the counter DIASR, except that Cap2 is not an amount but a count
    ''' charged at one eighth of the daily salary each.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02G")

                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                    ElseIf .Cap2 <> 0 Then
                        ' e.g. SueldoDiario 320 and Cap2 3 gives (320 / 8) * 3 = 120, stored as
                        ' -120.
                        .Total = (mTRABAJADOR.SueldoDiario / 8) * .Cap2 * (-1)

                    ElseIf .Cap3 <> 0 Then
                        ' Cap3 remains a raw amount taken as entered.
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

        Catch eX As Exception

            MessageBox.Show("p_02G_Retardos : " & eX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same rule as p_02A, with the day counter DIASS.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02H")

                If .Capturado Then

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

        Catch eX As Exception

            MessageBox.Show("p_02H_Suspendido : " & eX.Message)

        End Try

    End Function

    ''' <summary>
    ''' Unlike most 02 concepts, 02I is positive: its days add pay instead of deducting it.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then

                    ' A captured day count is stored in DIASC and paid at the daily salary, the
                    ' same way as the uncaptured branch below.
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
                    ' e.g. DIASC 2 at 300 gives +600.
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch eX As Exception

            MessageBox.Show("p_02I_PermisoCSueldo : " & eX.Message)

        End Try

    End Function

    ''' <summary>
    ''' For concept 02P a captured Cap1 is a finished amount, not days, and Cap2 and Cap3 are
    ''' ignored. Only the uncaptured path prices days, taken from DPXP, at the daily salary.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0

                    End If

                Else
                    ' e.g. DPXP 5 at 280 gives +1400, positive like 02I.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch eX As Exception

            MessageBox.Show("p_02P_PermisoPaternidad : " & eX.Message)

        End Try

    End Function


    ''' <summary>
    ''' Same rule as p_02A, with the day counter DIASX.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02J")

                If .Capturado Then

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

        Catch eX As Exception

            MessageBox.Show("p_02J_DescansoXVac : " & eX.Message)

        End Try

    End Function
#End Region

#Region "COMISIONES	"
    ''' <summary>
    ''' There is no Capturado check here: the first nonzero of Cap1, Cap2 and Cap3 becomes Total.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS

                If .Item("03").Cap1 <> 0 Then

                    .Item("03").Total = .Item("03").Cap1

                ElseIf .Item("03").Cap2 <> 0 Then

                    .Item("03").Total = .Item("03").Cap2

                ElseIf .Item("03").Cap3 <> 0 Then

                    ' If all three captures are zero, Total keeps the value it had before this
                    ' call.
                    .Item("03").Total = .Item("03").Cap3

                End If

                ' That carried-over Total is still added to PGR1 even when nothing was captured.
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento


            End With

        Catch eX As Exception

            MessageBox.Show("p_03_COMISIONES_ : " & eX.Message)

        End Try


    End Function
#End Region

#Region "HRAS EXTRAS"
    ''' <summary>
    ''' Concept 04 prices Cap1 units at the gPARAMS02.CuartosExtras rate and adds Cap2 as an extra
    ''' amount.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS


                If mCONCEPTOS.Item("04").Capturado Then

                    If .Item("04").Cap1 <> 0 Then
                        ' e.g. Cap1 4 at a rate of 50 gives 200, and a Cap2 of 30 then makes 230.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras

                    End If

                    ' Cap2 is added to whatever Total holds, so when Cap1 is zero it lands on the
                    ' value Total had before this call.
                    .Item("04").Total += .Item("04").Cap2

                End If

                ' Added to PGR1 even when the concept was not captured, using the untouched Total.
                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento


            End With

        Catch eX As Exception

            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & eX.Message)

        End Try


    End Function


    ''' <summary>
    ''' Pays pending days as concept 05, counted in DPEND. The days are either captured or derived
    ''' from a last movement of type "A" or "R" dated inside the previous period, when
    ''' PercPeriodoAnt is zero.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                ' DPEND is cleared first, so a stale count is not carried into this calculation;
                ' 05.Total itself is not cleared.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado Then
                    ' The capture is read from DPEND, not from 05. DPEND captured with Cap1 at
                    ' zero leaves 05 untouched.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' And and Or do not short-circuit, so every comparison is evaluated.
                    If mTRABAJADOR.PercPeriodoAnt = 0 _
                    And (mTRABAJADOR.UltimoMovimiento = "A" _
                    Or mTRABAJADOR.UltimoMovimiento = "R") _
                    Then
                        ' The last movement date must fall inside the previous period, with both
                        ' bounds inclusive.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                           mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                            ' The count is in calendar days from the movement date up to the first
                            ' day of the current period: a movement 4 days before FechaInicial
                            ' gives 4, so 4 times SueldoDiario is paid.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                        End If
                    End If
                End If
                ' Added to PGR1 whether or not either branch set 05, so a prior 05.Total is
                ' carried in when neither applied.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch eX As Exception

            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & eX.Message)

        End Try


    End Function

    ''' <summary>
    ''' Same first-nonzero rule as p_03 for concept 06, with no Capturado check and the same
    ''' carry-over of Total when all captures are zero.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                If .Item("06").Cap1 <> 0 Then

                    .Item("06").Total = .Item("06").Cap1

                ElseIf .Item("06").Cap2 <> 0 Then

                    .Item("06").Total = .Item("06").Cap2

                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3

                End If

                .Item("PGR1").Total += .Item("06").Total

                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento


            End With

        Catch eX As Exception

            MessageBox.Show("p_06_DESTAJOS_() : " & eX.Message)

        End Try

    End Function

    ''' <summary>
    ''' When captured, Total is Cap1 days at the daily salary plus Cap2 as an amount, e.g. 2 days at
    ''' 300 plus 100 gives 700.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                End If

                ' An uncaptured 07 keeps its previous Total, which still feeds PGR1.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch eX As Exception

            MessageBox.Show("p_07_NivelacionPuesto_() : " & eX.Message)

        End Try

    End Function


#End Region



End Class
