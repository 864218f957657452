' Computes payroll concept amounts for one worker and period, writing Total, Exento and Gravado on
' entries of a concepts collection keyed by code. Each routine lets a captured value (Cap1, Cap2
' or Cap3) win over a derived one; derived values come from saldo records, annual accumulations,
' other concepts, a global incapacity table or global parameters. The routines share state through
' that collection. PGR1, EX46 and EX49 gather amounts from several routines.
' p_46A_INCAPACIDAD_AL_40 fills 46B to 46D, which later routines read, and p_44Z_LIQFAEMPTRAB_
' consumes and zeroes 44, 44A and 28, so the call order matters. Every routine catches its own
' exceptions and reports them in a message box instead of passing them to the caller.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.DATOS

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO

#Region "NOMINAS"

    ''' <summary>
    ''' When concept 42A is captured, Total is the first nonzero of Cap1, Cap2 and Cap3, or 0 if all
    ''' three are zero. When it is not captured, Total keeps the value it had on entry. Exento and
    ''' Gravado are cleared in both cases, so this amount never enters the exempt or taxable split.
    ''' The last four parameters are not read here.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, _
                                                      mPERIODO As CLS_PERIODO, _
                                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                      mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                      mSALDOS As CLS_SALDOS_COLLECTION, _
                                                      mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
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
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            ' Any exception is shown in a message box and the routine returns normally.
            ' Assignments made before the failure stay in place, and the caller sees no error.
            MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unlike most routines here, this one does not check Capturado: the first nonzero capture
    ''' field wins, and with all three zero Total keeps its prior value. Concept 43 is also written
    ''' by p_43_LiquidacionFondoAhorroTrabajador, so the Total used here depends on which of the two
    ''' ran last.
    ''' </summary>
    Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                With .Item("PGR1")
                    ' In this file PGR1 is only ever added to (also by 47, 48 and 49Y), so it
                    ' gathers these totals. Running this routine twice in one calculation adds
                    ' concept 43 twice.
                    .Total = .Total + mCONCEPTOS("43").Total
                End With
                .Item("43").Exento = 0
                ' With Exento forced to 0 the whole Total is taxable; for example, a Total of 800
                ' gives Gravado 800.
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Without a capture, Total comes from saldo record 54 when one exists; when that record is
    ''' Nothing, Total keeps its previous value. A capture with all three fields zero gives 0. The
    ''' mANUALES block wraps the code, but nothing inside reads from it, and Exento and Gravado are
    ''' zeroed either way.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, _
                                                  mPERIODO As CLS_PERIODO, _
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mCONCEPTOS("44")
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
                        ' The Nothing check lets a worker with no 54 balance pass through without
                        ' an exception.
                        If mSALDOS("54") IsNot Nothing Then
                            .Total = mSALDOS("54").Saldo
                        End If
                    End If
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Mirrors p_44_DevolucionFondoAhorroTrabajador for concept 44A, reading balance 54A instead of
    ''' 54. p_44Z_LIQFAEMPTRAB_ later folds this Total into 44Z and resets it to 0, so this routine
    ''' must run first for the amount to carry over.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, _
                                                  mPERIODO As CLS_PERIODO, _
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mCONCEPTOS("44A")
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
                        If mSALDOS("54A") IsNot Nothing Then
                            .Total = mSALDOS("54A").Saldo
                        End If
                    End If
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same capture rule as the other routines. Without a capture, Total is derived from
    ''' concept 54's annual accumulation and concept 71, which must already hold its Total for this
    ''' period. Exento and Gravado are not touched, so they keep whatever earlier steps set.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43")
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
                    ' Division binds before subtraction, so only half of 71's Total is taken off.
                    ' For example, AcumuladoAnual 10000 and a 71 Total of 3000 give 10000 - 1500 =
                    ' 8500.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Exento and Gravado are left unchanged here, as in the worker version. As a traced case, a
    ''' 54A AcumuladoAnual of 4000 and a 71 Total of 3000 give 4000 - 1500 = 2500.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43A")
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
                    ' This uses the same formula as the worker liquidation, but from the
                    ' company fund, concept 54A, and from concept 71.
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Merges the two fund repayments and concept 28 into 44Z. Without a capture, Total is their
    ''' sum; for example, 5000 + 5000 + 300 = 10300. This needs p_44 and p_44A, and whatever sets
    ''' 28, to have run before it.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, _
                                 mPERIODO As CLS_PERIODO, _
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When 44Z is captured but all three capture fields are zero, 44Z keeps its prior
                ' Total rather than becoming 0.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + _
                                         .Item("28").Total
                End If
                ' The three source concepts are zeroed even when 44Z is captured, so their amounts
                ' appear only through 44Z. A second run would find them at 0 and, without a
                ' capture, would set 44Z to 0.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 45 against a ceiling. The ceiling is the daily base times 30.4, rounded to
    ''' a whole number, then prorated by days worked over the calendar days of the period's start
    ''' month and rounded again. The result feeds Total, Exento, Gravado and EX49.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, _
                         mPERIODO As CLS_PERIODO, _
                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         mSALDOS As CLS_SALDOS_COLLECTION, _
                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim vales_desp_max As Double
                        Dim uma_vigente As Double = 1.16
                        Dim datos As DataTable
                        ' The month length comes only from FechaInicial, so a period spanning two
                        ' months is prorated against its first month; a February start in a
                        ' non-leap year gives 28.
                        Dim dias_mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim dias_laborados As Double
                        ' Days worked start as the sum of these five day counters, and each later
                        ' step subtracts another counter from it.
                        dias_laborados = .Item("DVIG").Total + .Item("DVAC").Total + _
                                         .Item("DFXV").Total + _
                                         .Item("DPEND").Total + _
                                         .Item("DIASC").Total
                        ' Workers whose trimmed TipoTrabajador starts with S keep DINCAP, DIASM
                        ' and DIAST in the count; every other type has them deducted. An empty
                        ' trimmed type gives Mid an empty result, which counts as not S.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" Then
                            dias_laborados = dias_laborados - ( _
                                             .Item("DINCAP").Total + _
                                             .Item("DIASM").Total + _
                                             .Item("DIAST").Total)
                        End If
                        dias_laborados = dias_laborados - _
                                         .Item("DIASF").Total
                        dias_laborados = dias_laborados - _
                                         .Item("DIASJ").Total
                        dias_laborados = dias_laborados - _
                                         .Item("DIASP").Total
                        dias_laborados = dias_laborados - _
                                         .Item("DIASR").Total
                        dias_laborados = dias_laborados - .Item("DIASS").Total
                        dias_laborados = dias_laborados - .Item("DIASX").Total
                        ' IIf evaluates both arguments before choosing. UMA_Diario is the daily
                        ' base only when Aplica_Uma equals "SI"; any other value selects
                        ' SalarioMinimoDf.
                        Dim sueldoMinDF As Double = IIf(mTRABAJADOR.Aplica_Uma = "SI", gpARAMS02.UMA_Diario, gpARAMS02.SalarioMinimoDf)
                        vales_desp_max = sueldoMinDF * 30.4
                        ' Rounds by hand to a whole number: a fraction above 0.5 rounds up, and
                        ' anything up to and including 0.5 is truncated. For example, 103.74 x
                        ' 30.4 = 3153.696 becomes 3154, and a fraction of exactly .5 goes down.
                        ' The Decimal conversion throws for values outside Decimal's range, which
                        ' ends in the Catch.
                        If vales_desp_max - Convert.ToDouble(Math.Truncate(New Decimal(vales_desp_max))) > 0.5 Then
                            vales_desp_max = Convert.ToDouble((Math.Truncate(New Decimal(vales_desp_max)) + 1))
                        Else
                            vales_desp_max = Convert.ToDouble(Math.Truncate(New Decimal(vales_desp_max)))
                        End If
                        ' Prorating example: a ceiling of 3154 with 30 days in the month and 15
                        ' worked gives 1577, which the rounding below leaves as it is.
                        vales_desp_max = (vales_desp_max / dias_mes) * dias_laborados
                        If vales_desp_max - Convert.ToDouble(Math.Truncate(New Decimal(vales_desp_max))) > 0.5 Then
                            vales_desp_max = Convert.ToDouble((Math.Truncate(New Decimal(vales_desp_max)) + 1))
                        Else
                            vales_desp_max = Convert.ToDouble(Math.Truncate(New Decimal(vales_desp_max)))
                        End If
                        ' A captured value bypasses both the calculation and the ceiling. Cap1
                        ' becomes Total and Exento and is copied to EX49, while Gravado is not
                        ' written and keeps its earlier value.
                        If .Item("45").Capturado Then
                            .Item("45").Total = .Item("45").Cap1
                            .Item("45").Exento = .Item("45").Cap1
                            .Item("EX49").Total = .Item("45").Total
                        Else
                            Dim adic_vales As Double
                            Dim vales_desp As Double
                            .Item("45").Total = 0
                            Dim vales_desp_dia As Double
                            ' S types get a fixed parameter prorated by days: ValesDespensaSc /
                            ' days in month x days worked. Other types get a share of pay:
                            ' SueldoDiario x days worked x ValesDespensaCp, for example 500 x 15 x
                            ' 0.1 = 750.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                vales_desp_dia = gpARAMS02.ValesDespensaSc
                                vales_desp = (vales_desp_dia / dias_mes) * dias_laborados
                            Else
                                vales_desp_dia = gpARAMS02.ValesDespensaCp
                                vales_desp = mTRABAJADOR.SueldoDiario * dias_laborados * vales_desp_dia
                            End If
                            ' Uses the same round-half-down rule as the ceiling, so the capped and
                            ' uncapped amounts are compared as whole numbers.
                            If vales_desp - Convert.ToDouble(Math.Truncate(New Decimal(vales_desp))) > 0.5 Then
                                vales_desp = Convert.ToDouble((Math.Truncate(New Decimal(vales_desp)) + 1))
                            Else
                                vales_desp = Convert.ToDouble(Math.Truncate(New Decimal(vales_desp)))
                            End If
                            'Asignacion vales_desp
                            If vales_desp > vales_desp_max Then vales_desp = vales_desp_max
                            ' Total has already been capped at the ceiling, so the IIf below picks
                            ' Total: Exento equals Total and Gravado ends at 0. For example, a
                            ' computed 1800 against a ceiling of 1577 gives Total 1577, Exento
                            ' 1577 and Gravado 0.
                            .Item("45").Total = vales_desp
                            Dim vales_desp_ex As Double
                            vales_desp_ex = IIf(.Item("45").Total <= vales_desp_max, .Item("45").Total, vales_desp_max)
                            .Item("45").Exento = vales_desp_ex
                            .Item("45").Gravado = .Item("45").Total - vales_desp_ex
                            ' EX49 is overwritten here rather than accumulated, so it holds only
                            ' this concept's exempt amount.
                            .Item("EX49").Total = vales_desp_ex
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The worker key is included in the message to identify which record failed.
            MessageBox.Show("p_45_ValesDespensa_ (" + mTRABAJADOR.Clave.Trim() + "): " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs only when the global Subsidio_Incap setting is nonzero; otherwise concept 46 is left as
    ''' it is. Capture fields are read without checking Capturado. Cap1 counts days at 40% of
    ''' SueldoDiario (300 x 0.4 x 5 = 600), Cap2 counts days at the full SueldoDiario, and Cap3 is
    ''' an amount taken as is. With all three zero, Total keeps its prior value.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, _
                                 mPERIODO As CLS_PERIODO, _
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If gpARAMS02.Subsidio_Incap Then
                        If .Item("46").Cap1 <> 0 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                        ElseIf .Item("46").Cap2 <> 0 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                        ElseIf .Item("46").Cap3 <> 0 Then
                            .Item("46").Total = .Item("46").Cap3
                        End If
                        ' When Subsidio_Incap compares equal to 1, the whole Total is taxable; any
                        ' other nonzero setting makes it all exempt.
                        .Item("46").Exento = IIf(gpARAMS02.Subsidio_Incap = 1, 0, .Item("46").Total)

                        .Item("46").Gravado = IIf(gpARAMS02.Subsidio_Incap = 1, .Item("46").Total, 0)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When 46A is captured, only 46A takes Cap1, and 46B to 46D are left alone. Otherwise the
    ''' worker's incapacity row is split into four amounts written to 46A, 46B, 46C and 46D. p_46B,
    ''' p_46C and p_46D then read these as their Totals, so this routine has to run before them.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(mTRABAJADOR As CLS_TRABAJADORc, _
                                 mPERIODO As CLS_PERIODO, _
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 mSALDOS As CLS_SALDOS_COLLECTION, _
                                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("46A").Capturado Then
                        .Item("46A").Total = .Item("46A").Cap1
                    Else
                        Dim DR() As DataRow, FN As String, row As DataRow
                        ' Single quotes in the key are doubled so that the key stays one literal
                        ' inside the DataTable.Select filter.
                        FN = "(CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "')"
                        DR = gdtINCAPACIDADESANTI.Select(FN)
                        Dim C40, C60, IMSS, SSVT As Double
                        ' With no matching row, the four Double locals keep their default of 0, so
                        ' all four concepts are set to 0. Only DR(0) is used, even when several
                        ' rows match.
                        If DR.Length > 0 Then
                            row = DR(0)
                            ' The column values convert implicitly under Option Strict Off. A
                            ' DBNull in any of these columns raises an exception that ends in the
                            ' Catch.
                            Dim Dias As Integer = row("duracion")
                            Dim Tipo As String = row("tipo")
                            Dim Clasificacion As String = row("clasificacion")
                            C40 = 0
                            C60 = 0
                            IMSS = 0
                            SSVT = 0
                            ' For EG with a classification starting with 2, three days are dropped
                            ' once the duration exceeds three: 10 days become 7, while 3 days stay
                            ' 3.
                            If Tipo.Trim = "EG" Then
                                If Mid(Clasificacion, 1, 1) = "2" Then
                                    If Dias > 3 Then
                                        Dias -= 3
                                    End If
                                End If
                            End If
                            ' InStr returns the position of TipoFactor within the list text, and
                            ' any nonzero position counts as True. The match is therefore by
                            ' substring of that text rather than by whole code.
                            If InStr("CB,CC,CD,CE,SA", mTRABAJADOR.TipoFactor.Trim) Then
                                If Tipo.Trim = "EG" Then
                                    ' For these factor types, EG splits the daily salary 40/60.
                                    ' With SueldoDiario 400 and 7 days, C40 = 1120 and C60 = 1680.
                                    C40 = mTRABAJADOR.SueldoDiario * Dias * 0.4
                                    C60 = mTRABAJADOR.SueldoDiario * Dias * 0.6
                                    IMSS = 0
                                    SSVT = 0
                                Else
                                    ' AT/RT and POS/ENL/PRE/MAT use SueldoIntegrado for full days
                                    ' in both factor branches. Any other Tipo leaves all four
                                    ' amounts at 0.
                                    If Tipo.Trim = "AT" Or Tipo.Trim = "RT" Then
                                        C40 = 0
                                        C60 = 0
                                        IMSS = mTRABAJADOR.SueldoIntegrado * Dias
                                        SSVT = 0
                                    End If
                                    If Tipo.Trim = "POS" Or Tipo.Trim = "ENL" _
                                            Or Tipo.Trim = "PRE" Or Tipo.Trim = "MAT" Then
                                        C40 = 0
                                        C60 = 0
                                        IMSS = 0
                                        SSVT = mTRABAJADOR.SueldoIntegrado * Dias
                                    End If
                                End If
                            Else
                                ' For other factor types, EG produces only the 60% part, based on
                                ' SueldoIntegrado; for example, 450 x 7 x 0.6 = 1890, and C40
                                ' stays 0.
                                If Tipo.Trim = "EG" Then
                                    C40 = 0
                                    C60 = mTRABAJADOR.SueldoIntegrado * Dias * 0.6
                                    IMSS = 0
                                    SSVT = 0
                                Else
                                    If Tipo.Trim = "AT" Or Tipo.Trim = "RT" Then
                                        C40 = 0
                                        C60 = 0
                                        IMSS = mTRABAJADOR.SueldoIntegrado * Dias
                                        SSVT = 0
                                    End If
                                    If Tipo.Trim = "POS" Or Tipo.Trim = "ENL" _
                                            Or Tipo.Trim = "PRE" Or Tipo.Trim = "MAT" Then
                                        C40 = 0
                                        C60 = 0
                                        IMSS = 0
                                        SSVT = mTRABAJADOR.SueldoIntegrado * Dias
                                    End If
                                End If
                            End If
                        End If
                        .Item("46A").Total = C40
                        .Item("46B").Total = C60
                        .Item("46C").Total = IMSS
                        .Item("46D").Total = SSVT
                    End If
                    ' This runs for captured and computed values alike: 46A is fully exempt, and
                    ' its amount is added to EX46.
                    .Item("46A").Exento = .Item("46A").Total
                    .Item("46A").Gravado = 0
                    With .Item("EX46")
                        ' EX46 is only ever added to, by 46A through 46E, so it sums their exempt
                        ' amounts. Each routine must run once per calculation, or its amount is
                        ' counted again.
                        .Total = .Total + mCONCEPTOS("46A").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses Cap1 when captured. Otherwise it keeps the Total that p_46A_INCAPACIDAD_AL_40 wrote to
    ''' 46B, so it depends on running after that routine. The whole Total is exempt and added to
    ''' EX46.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(mTRABAJADOR As CLS_TRABAJADORc, _
                             mPERIODO As CLS_PERIODO, _
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             mSALDOS As CLS_SALDOS_COLLECTION, _
                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46B").Capturado Then
                    .Item("46B").Total = .Item("46B").Cap1
                End If
                .Item("46B").Exento = .Item("46B").Total
                .Item("46B").Gravado = 0
                With .Item("EX46")
                    .Total = .Total + mCONCEPTOS("46B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same pattern for 46C. Its uncaptured Total is the IMSS amount from
    ''' p_46A_INCAPACIDAD_AL_40 (SueldoIntegrado x days for AT or RT).
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(mTRABAJADOR As CLS_TRABAJADORc, _
                         mPERIODO As CLS_PERIODO, _
                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         mSALDOS As CLS_SALDOS_COLLECTION, _
                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46C").Capturado Then
                    .Item("46C").Total = .Item("46C").Cap1
                End If
                .Item("46C").Exento = .Item("46C").Total
                .Item("46C").Gravado = 0
                With .Item("EX46")
                    .Total = .Total + mCONCEPTOS("46C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46C_INC_R_TRABAJO : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same pattern for 46D. Its uncaptured Total is the SSVT amount that
    ''' p_46A_INCAPACIDAD_AL_40 sets for POS, ENL, PRE and MAT.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(mTRABAJADOR As CLS_TRABAJADORc, _
                                mPERIODO As CLS_PERIODO, _
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                mSALDOS As CLS_SALDOS_COLLECTION, _
                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46D").Capturado Then
                    .Item("46D").Total = .Item("46D").Cap1
                End If
                .Item("46D").Exento = .Item("46D").Total
                .Item("46D").Gravado = 0
                With .Item("EX46")
                    .Total = .Total + mCONCEPTOS("46D").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same pattern, but no routine in this file writes 46E. Without a capture, its
    ''' Total is whatever it held on entry.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(mTRABAJADOR As CLS_TRABAJADORc, _
                             mPERIODO As CLS_PERIODO, _
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             mSALDOS As CLS_SALDOS_COLLECTION, _
                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46E").Capturado Then
                    .Item("46E").Total = .Item("46E").Cap1
                End If
                .Item("46E").Exento = .Item("46E").Total
                .Item("46E").Gravado = 0
                With .Item("EX46")
                    .Total = .Total + mCONCEPTOS("46E").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 replaces Total only when 47 is captured; otherwise Total keeps its entry value. The
    ''' Total is added to PGR1 and made fully taxable; for example, 1200 gives Exento 0 and Gravado
    ''' 1200.
    ''' </summary>
    Public Function p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR As CLS_TRABAJADORc, _
                            mPERIODO As CLS_PERIODO, _
                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            mSALDOS As CLS_SALDOS_COLLECTION, _
                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("47").Capturado Then
                    .Item("47").Total = .Item("47").Cap1
                End If
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS("47").Total
                End With
                .Item("47").Exento = 0
                .Item("47").Gravado = .Item("47").Total - .Item("47").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same steps as p_47_REMBOLSO_GAS_MEDI for concept 48: an optional Cap1, an
    ''' addition to PGR1, and the whole Total taxable.
    ''' </summary>
    Public Function p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR As CLS_TRABAJADORc, _
                                  mPERIODO As CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  mSALDOS As CLS_SALDOS_COLLECTION, _
                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("48").Capturado Then
                    .Item("48").Total = .Item("48").Cap1
                End If
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS("48").Total
                End With
                .Item("48").Exento = 0
                .Item("48").Gravado = .Item("48").Total - .Item("48").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same steps for 49Y. As with 43, 47 and 48, PGR1 grows by this Total each time
    ''' the routine runs.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(mTRABAJADOR As CLS_TRABAJADORc, _
                          mPERIODO As CLS_PERIODO, _
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          mSALDOS As CLS_SALDOS_COLLECTION, _
                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("49Y").Capturado Then
                    .Item("49Y").Total = .Item("49Y").Cap1
                End If
                With .Item("PGR1")
                    .Total = .Total + mCONCEPTOS("49Y").Total
                End With
                .Item("49Y").Exento = 0
                .Item("49Y").Gravado = .Item("49Y").Total - .Item("49Y").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " + ex.Message)
        End Try
    End Function

#End Region
End Class
