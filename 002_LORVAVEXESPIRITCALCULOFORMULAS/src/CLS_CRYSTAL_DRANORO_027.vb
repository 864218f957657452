' Computes the payroll concepts for one worker and one period: base salary, fees, seventh day,
' absences, leaves, late arrivals, suspensions, commissions and extra quarters, all held in the
' shared mCONCEPTOS collection keyed by concept code. Most methods follow one pattern: when a
' concept is Capturado, Cap1 is read as days (times SueldoDiario) and Cap2 or Cap3 as a direct
' amount; otherwise the days come from a companion counter concept and are written back into Cap1.
' Every method then sets Exento to 0, so Gravado equals Total. Some methods also add their Total
' into the PGR1 accumulator, and p_01_Sueldo sets DNOM which p_02_SeptimoDia adds to, so the call
' order matters.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO
    Dim OPERACION As String


    ''' <summary>
    ''' Base salary (concept 01). Only mCONCEPTOS and mTRABAJADOR are read beyond
    ''' mPERIODO.TipoNomina; mANUALES, mSALDOS and mTIEMPoEXTRA are not used. Nothing is returned
    ''' explicitly, so the caller always gets Nothing and must read the results from the concepts.
    ''' </summary>
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'SUELDO NORMAL
                        If mCONCEPTOS("01").Capturado Then
                            ' Manual entry: Cap1 holds days and wins over Cap2. DNOM is
                            ' overwritten with those days, not added to, so this must run before
                            ' p_02_SeptimoDia adds its own days. Example: Cap1 = 7 and
                            ' SueldoDiario = 300 give Total = 2100 and DNOM = 7.
                            If mCONCEPTOS("01").Cap1 <> 0 Then
                                mCONCEPTOS("DNOM").Total = mCONCEPTOS("01").Cap1
                                mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1
                            ElseIf mCONCEPTOS("01").Cap2 <> 0 Then
                                ' Cap2 is taken as a ready amount; DNOM is left as it was in this
                                ' branch.
                                mCONCEPTOS("01").Total = (mCONCEPTOS("01").Cap2)
                            Else
                                mCONCEPTOS("01").Total = 0
                            End If
                        Else

                            ' No manual entry: the days come from the DVIG concept's Total and are
                            ' written into Cap1, so later readers see the days used.
                            If mCONCEPTOS("DVIG").Capturado Then
                                mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total
                                mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1
                            Else
                                ' Cap1 is filled from DVIG before the validity check so the
                                ' fallback below has days to multiply. The kardex must be loaded
                                ' before GetValidaSueldosVigenciaMovimiento is asked about salary
                                ' changes.
                                mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total
                                mTRABAJADOR.LoadKardexBasico()
                                ' Both conditions must hold: the worker passes the validity check
                                ' for this company and payroll type, and modo is "N". Then
                                ' MovimientoEnPeriodoActualVigenciasSueldoDiario fills
                                ' vig_sueldo_diario, and that value becomes Total directly,
                                ' without multiplying by Cap1.
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim()) And modo = "N" Then
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString().Trim())
                                    mCONCEPTOS("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    ' Any other mode, or a worker failing the check, falls back to
                                    ' days × SueldoDiario. Example: DVIG 15 days at 200 gives
                                    ' 3000.
                                    mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1
                                End If


                            End If
                        End If
                        ' No part of the salary is exempt, so the taxable part is the full Total.
                        mCONCEPTOS("01").Exento = 0
                        mCONCEPTOS("01").Gravado = mCONCEPTOS("01").Total - mCONCEPTOS("01").Exento
                        ' PGR1 is accumulated with +=, so calling this twice for the same worker
                        ' counts the salary twice in PGR1.
                        mCONCEPTOS("PGR1").Total += mCONCEPTOS("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed. Writes made before the
            ' failure stay in the concepts, so totals can be partial.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fees (concept 01A): the manual Cap1 amount if captured, otherwise the worker's monthly
    ''' salary. Either way the Total is added to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS("01A").Capturado Then
                        ' Cap1 is an amount here, not days; it is not multiplied by the daily
                        ' salary.
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1
                    Else
                        ' Inside the nested With blocks, .SueldoMensual binds to the innermost
                        ' block, mTRABAJADOR.
                        mCONCEPTOS("01A").Total = .SueldoMensual
                    End If
                    'PERCEPCIONES GRAVADAS 1
                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("01A").Total
                    ' The PGR1 sum above only uses Total, so setting Exento and Gravado after it
                    ' does not change PGR1.
                    mCONCEPTOS("01A").Exento = 0
                    mCONCEPTOS("01A").Gravado = mCONCEPTOS("01A").Total - mCONCEPTOS("01A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assimilable fees (concept 01B): only a manual Cap1 sets the Total.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                'Honorarios Asimilables
                If mCONCEPTOS("01B").Capturado Then
                    ' When not captured, Total keeps whatever value it already had, and that value
                    ' is still added to PGR1 below.
                    mCONCEPTOS("01B").Total = mCONCEPTOS("01B").Cap1
                End If
                'PERCEPCIONES GRAVADAS 1
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("01B").Total
                mCONCEPTOS("01B").Exento = 0
                mCONCEPTOS("01B").Gravado = mCONCEPTOS("01B").Total - mCONCEPTOS("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh day (concept 02). It does not add to PGR1; it feeds the day counters DNOM and SEPD
    ''' instead.
    ''' </summary>
    Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            'Totales dias y monto
            With mCONCEPTOS("02")
                If .Capturado Then
                    ' Cap1 is checked first, then Cap2, then Cap3; the first non-zero one decides,
                    ' and all zero gives Total 0.
                    If .Cap1 <> 0 Then 'Primero que nada revisa si el Cap1 esta capturado
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is added to, on top of the days p_01_Sueldo wrote, and SEPD.Total
                        ' is overwritten with the seventh-day count. Example: DNOM 6 plus Cap1 1
                        ' gives 7.
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 are direct amounts and do not touch DNOM or SEPD.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else 'CUANDO ESTA VACIO
                    ' The parameter compares against the exact text "NO". With that value the days
                    ' come from SEPD.Cap1; any other value uses SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    ' Example: SEPD gives 1 day and SueldoDiario is 250, so Total is 250.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' Seventh-day pay is fully taxable here, like the base salary.
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unjustified absences (concept 02A) become a negative amount. DIASF carries the absent days
    ''' between entry and calculation.
    ''' </summary>
    Public Function p_02A_FaltaInjust(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            'Totales dias y monto
            With mCONCEPTOS("02A")
                If .Capturado Then
                    ' A manual day count also updates DIASF, so later readers of DIASF see the
                    ' entered days. The -1 makes the deduction negative. Example: 2 days at 300
                    ' give -600.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 are used with the sign they were entered with; they are
                        ' not negated.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without manual entry the days come from DIASF and are copied into Cap1 for
                    ' display.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                End If
                ' Gravado equals Total, so for absences the taxable part is negative and reduces
                ' the taxable base.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' General illness incapacity (concept 02B): the same negative-days pattern as 02A, using
    ''' DINCAP as the day counter.
    ''' </summary>
    Public Function p_02B_IncapEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            'Totales dias y monto
            With mCONCEPTOS("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        ' Example: DINCAP 3 days at 180 gives -540.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' DINCAP.Total is both copied into Cap1 and used as the multiplier, so both
                    ' always show the same days.
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity incapacity (concept 02C) follows the same pattern with DIASM as the shared day
    ''' counter. Paid days come out negative.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            'Totales dias y monto
            With mCONCEPTOS("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        ' Manual Cap1 days overwrite DIASM.Total before the amount is derived,
                        ' keeping the counter in step with the entry.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The automatic path reads DIASM; if nothing filled it, Cap1 and Total take
                    ' whatever DIASM holds.
                    .Cap1 = mCONCEPTOS("DIASM").Total

                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-risk incapacity (concept 02D): negative days × SueldoDiario, with DIAST as the day
    ''' counter.
    ''' </summary>
    Public Function p_02D_IncapRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            'Totales dias y monto
            With mCONCEPTOS("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        ' Example: 4 entered days at 250 set DIAST to 4 and Total to -1000.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 mirrors DIAST so the shown days match the amount below.
                    .Cap1 = mCONCEPTOS("DIAST").Total

                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Solidarity leave (concept 02E): the same negative deduction, with DIASO as the day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            'Totales dias y monto
            With mCONCEPTOS("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' A manual day count is pushed into DIASO so that concept stays consistent
                        ' with this one.
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' Cap1 is overwritten on every automatic run, so an earlier manual value that
                    ' was not marked Capturado is lost.
                    .Cap1 = mCONCEPTOS("DIASO").Total

                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Leave without pay (concept 02F): days from Cap1 or DIASP, deducted as a negative amount.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            'Totales dias y monto
            With mCONCEPTOS("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        ' Example: 1 day at 400 gives -400, and DIASP becomes 1.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The automatic path takes both the displayed days and the multiplier from
                    ' DIASP.
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Late arrivals (concept 02G): each day in Cap1 or DIASR deducts a full SueldoDiario as a
    ''' negative amount.
    ''' </summary>
    Public Function p_02G_Retardos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            'Totales dias y monto
            With mCONCEPTOS("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASR is overwritten, not added to, by the entered count.
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' With no entry, the DIASR count decides the deduction. Example: DIASR 2 at
                    ' 150 gives -300.
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Suspension (concept 02H): days from Cap1 or DIASS, turned into a negative amount of daily
    ''' salary.
    ''' </summary>
    Public Function p_02H_Suspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            'Totales dias y monto
            With mCONCEPTOS("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The entered days replace DIASS.Total before the deduction is computed.
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 and Total follow DIASS; zero days give a zero deduction.
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Leave with pay (concept 02I): the same pattern but with no -1, so the days are paid as a
    ''' positive amount. DIASC is the day counter.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            'Permiso con Cargo a sueldo
            'Totales dias y monto
            With mCONCEPTOS("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        ' Example: 2 days at 300 give +600, and DIASC becomes 2.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Automatic path: DIASC supplies the days, and Cap1 mirrors them.
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave (concept 02P): unlike the other leaves, a manual Cap1 is taken as an amount,
    ''' and Cap2 and Cap3 are not read.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Cap1 goes into Total unchanged; it is not multiplied by SueldoDiario.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without manual entry the days come from DPXP and are paid at SueldoDiario as
                    ' a positive amount. Example: 5 days at 200 give 1000.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest for vacations (concept 02J): days from Cap1 or DIASX, deducted as a negative amount of
    ''' daily salary.
    ''' </summary>
    Public Function p_02J_DescansoXVac(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            'Totales dias y monto
            With mCONCEPTOS("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASX is set from the manual days so that other concepts reading it see
                        ' the same count.
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Example: DIASX 3 at 220 gives Cap1 3 and Total -660.
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Commissions (concept 03): the Capturado flag is not checked. The first non-zero of Cap1,
    ''' Cap2 and Cap3 becomes the Total.
    ''' </summary>
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    ' If all three are zero, Total is left unchanged and that prior value is still
                    ' added to PGR1.
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                'Percepciones gravadas
                mCONCEPTOS("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra quarters (concept 04): a manual quantity at the configured rate, or a calculated cost
    ''' for the period's dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim dt As New DataTable
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim dr As DataRow
                        Dim decCosto As Double = 0
                        Dim intCant As Integer = 0
                        ' Total is reset first, so a failed or empty lookup leaves 0 rather than a
                        ' stale amount.
                        mCONCEPTOS("04").Total = 0
                        If mCONCEPTOS("04").Capturado Then
                            ' Cap1 is the quantity, priced at gPARAMS02.CuartosExtras, and Cap2 is
                            ' added on top as an extra amount. Example: 4 × 50 + 20 = 220.
                            mCONCEPTOS("04").Total = mCONCEPTOS("04").Cap1 * gPARAMS02.CuartosExtras
                            mCONCEPTOS("04").Total += mCONCEPTOS("04").Cap2

                        Else
                            ' The lookup is scoped by company, worker, the period's first and last
                            ' dates, the configured rate and the upper-cased form key.
                            dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), mTRABAJADOR.Clave.Trim(), .FechaInicial, .FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            If dt IsNot Nothing Then
                                ' Only the first row is read; any further rows are ignored.
                                If dt.Rows.Count > 0 Then
                                    dr = dt.Rows(0)
                                    ' A DBNull in COSTO_TOTAL or TOTAL_CUARTOS is turned into 0.
                                    decCosto = IIf(Not IsDBNull(dr.Item("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0)
                                    intCant = IIf(Not IsDBNull(dr.Item("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0)
                                End If
                                ' These run whenever the table exists, so an empty table sets Cap1
                                ' and Total to 0. A Nothing table leaves Cap1 untouched and Total
                                ' at its reset value of 0.
                                mCONCEPTOS("04").Cap1 = intCant
                                mCONCEPTOS("04").Total = decCosto
                            End If
                        End If
                        ' Whatever amount was settled on above is added into PGR1, and it is fully
                        ' taxable.
                        mCONCEPTOS("PGR1").Total += mCONCEPTOS("04").Total
                        mCONCEPTOS("04").Exento = 0
                        mCONCEPTOS("04").Gravado = mCONCEPTOS("04").Total - mCONCEPTOS("04").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
