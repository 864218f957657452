' Computes one worker's payroll concept amounts for a period. Each routine looks up its concepts
' by code in the CONCEPTOS collection and sets Total from the captured values Cap1, Cap2 or Cap3,
' or from a companion day-count concept when nothing was captured, then sets Exento to zero so
' Gravado equals Total. Routines share state only through the collection items and the global
' gPARAMS02. Salary, honorarium and commission amounts are added into PGR1 with +=. Day counters
' such as DNOM are overwritten by one routine and added to by another, so call order matters.
' Errors are shown in a message box and swallowed, and the functions return Nothing.
Imports System.Windows.Forms
Imports MinetraCore.v5._2._3._0
Imports MinetraLogic.v5._2._3._0
Imports Procnasa.v5._2._3._0

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Captured with Cap1 holds days: Total = SueldoDiario × days, and DNOM is overwritten with
    ''' those days (e.g. 300 × 15 = 4500, DNOM = 15). Captured with Cap2 holds a fixed amount, and
    ''' with neither the Total is zero. Not captured takes the days from DVIG, and when the vigencia
    ''' check passes in mode "N" it takes the amount computed from the kardex. Because DNOM is
    ''' assigned here but added to in p_02_SeptimoDia, this routine must run first or it wipes the
    ''' seventh-day days.
    ''' </summary>
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String)
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO

            If CONCEPTOS.Item("01").Capturado Then
                ' Cap1 is tested before Cap2, so when both are non-zero the day count wins and the
                ' fixed amount is ignored.
                If Not (CONCEPTOS.Item("01").Cap1 = 0) Then
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("01").Cap1
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                ElseIf Not (CONCEPTOS.Item("01").Cap2 = 0) Then
                    CONCEPTOS.Item("01").Total = CONCEPTOS.Item("01").Cap2
                Else
                    CONCEPTOS.Item("01").Total = 0
                End If
            Else
                ' Whatever PagoVigencia holds, Cap1 receives the DVIG Total, so the multiplication
                ' below and any later reader of Cap1 see the vigencia day count.
                If gPARAMS02.PagoVigencia = "NO" Then
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                Else
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                End If

                TRABAJADOR.LoadKardexBasico()
                ' And is not short-circuiting, so GetValidaSueldosVigenciaMovimiento runs even
                ' when modo is not "N". The mid-period salary path needs both conditions;
                ' otherwise it falls back to days × SueldoDiario.
                If TRABAJADOR.GetValidaSueldosVigenciaMovimiento(TRABAJADOR.ClaveCompania.Trim, PERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                    TRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(TRABAJADOR, PERIODO.TipoNomina.ToString.Trim)
                    ' Total takes vig_sueldo_diario as a finished amount, not multiplied by Cap1,
                    ' so the preceding call must leave the whole period's pay in that property.
                    CONCEPTOS.Item("01").Total = TRABAJADOR.vig_sueldo_diario
                Else
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                End If
            End If

            CONCEPTOS.Item("01").Exento = 0
            CONCEPTOS.Item("01").Gravado = CONCEPTOS.Item("01").Total - CONCEPTOS.Item("01").Exento

            ' PGR1 accumulates. Calling this twice in one run adds the salary twice, and the
            ' honorarium and commission routines add into the same total.
            CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("01").Total)
        Catch ex As Exception
            ' A missing concept key or a failed kardex call ends up here. Values already assigned
            ' before the failure stay in the collection.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is the amount to pay. Otherwise the monthly salary is paid whole, with
    ''' no day proration. The amount is added to PGR1 before Gravado is set, which is harmless
    ''' because PGR1 reads only Total.
    ''' </summary>
    Public Function p_01A_Honorarios(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR = mTRABAJADOR
            If CONCEPTOS.Item("01A").Capturado Then
                CONCEPTOS.Item("01A").Total = CONCEPTOS.Item("01A").Cap1
            Else
                CONCEPTOS.Item("01A").Total = TRABAJADOR.SueldoMensual
            End If

            CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("01A").Total)
            CONCEPTOS.Item("01A").Exento = 0
            CONCEPTOS.Item("01A").Gravado = CONCEPTOS.Item("01A").Total - CONCEPTOS.Item("01A").Exento
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured concept changes Total. When nothing is captured, the Total already in the
    ''' item is kept and is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("01B").Capturado Then CONCEPTOS.Item("01B").Total = CONCEPTOS.Item("01B").Cap1

            CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("01B").Total)
            CONCEPTOS.Item("01B").Exento = 0
            CONCEPTOS.Item("01B").Gravado = CONCEPTOS.Item("01B").Total - CONCEPTOS.Item("01B").Exento
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay follows the same precedence as salary: Cap1 days, then a Cap2 amount, then a
    ''' Cap3 amount, then zero. When not captured, the days come from SEPD (its Cap1 when
    ''' PagoVigencia is "NO", its Total otherwise) and are priced at SueldoDiario. This amount is
    ''' not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS = mCONCEPTOS

            Dim cDIAS = CONCEPTOS.Item("02")
            If cDIAS.Capturado Then
                If Not (cDIAS.Cap1 = 0) Then
                    cDIAS.Total = cDIAS.Cap1 * mTRABAJADOR.SueldoDiario
                    ' DNOM is incremented here, not overwritten, so paid days accumulate on top of
                    ' what p_01_Sueldo left. SEPD is then overwritten with the captured days.
                    CONCEPTOS.Item("DNOM").Total += (cDIAS.Cap1)
                    CONCEPTOS.Item("SEPD").Total = cDIAS.Cap1
                ElseIf Not (cDIAS.Cap2 = 0) Then
                    cDIAS.Total = cDIAS.Cap2
                ElseIf Not (cDIAS.Cap3 = 0) Then
                    cDIAS.Total = cDIAS.Cap3
                Else
                    cDIAS.Total = 0
                End If
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    cDIAS.Cap1 = CONCEPTOS.Item("SEPD").Cap1
                Else
                    cDIAS.Cap1 = CONCEPTOS.Item("SEPD").Total
                End If
                cDIAS.Total = cDIAS.Cap1 * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS.Item("02").Exento = 0
            CONCEPTOS.Item("02").Gravado = CONCEPTOS.Item("02").Total - CONCEPTOS.Item("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Absence deduction. Captured Cap1 days set DIASF and give a negative Total, e.g. 2 days × 300
    ''' → -600. Cap2 and Cap3 are copied with their sign as entered, so a deduction entered there
    ''' must already be negative. When not captured, Cap1 and the amount come from DIASF.
    ''' </summary>
    Public Function p_02A_FaltaInjust(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim cDIAS = mCONCEPTOS.Item("02A")
            If cDIAS.Capturado Then
                If Not (cDIAS.Cap1 = 0) Then
                    mCONCEPTOS.Item("DIASF").Total = cDIAS.Cap1
                    cDIAS.Total = cDIAS.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (cDIAS.Cap2 = 0) Then
                    cDIAS.Total = cDIAS.Cap2
                ElseIf Not (cDIAS.Cap3 = 0) Then
                    cDIAS.Total = cDIAS.Cap3
                Else
                    cDIAS.Total = 0
                End If
            Else
                ' Both branches of the 15-day test compute the same negative value, so the result
                ' is -DIASF × SueldoDiario for any count.
                cDIAS.Cap1 = mCONCEPTOS.Item("DIASF").Total
                If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                    cDIAS.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                Else
                    cDIAS.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
            End If
            cDIAS.Exento = 0
            cDIAS.Gravado = cDIAS.Total - cDIAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Disability deduction, same pattern as the absence routine, with DINCAP as the companion day
    ''' counter: captured Cap1 days are written to DINCAP, and uncaptured runs read days back from
    ''' it. Only the Cap1 path negates; Cap2 and Cap3 amounts keep their entered sign.
    ''' </summary>
    Public Function p_02B_IncapEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim cDIAS = CONCEPTOS.Item("02B")
            If cDIAS.Capturado Then
                If Not (cDIAS.Cap1 = 0) Then
                    CONCEPTOS.Item("DINCAP").Total = cDIAS.Cap1
                    cDIAS.Total = cDIAS.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (cDIAS.Cap2 = 0) Then
                    cDIAS.Total = cDIAS.Cap2
                ElseIf Not (cDIAS.Cap3 = 0) Then
                    cDIAS.Total = cDIAS.Cap3
                Else
                    cDIAS.Total = 0
                End If
            Else
                cDIAS.Cap1 = CONCEPTOS.Item("DINCAP").Total

                cDIAS.Total = CONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            cDIAS.Exento = 0
            cDIAS.Gravado = cDIAS.Total - cDIAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern, using DIASM as the companion day counter. With no capture and DIASM
    ''' at zero, the Total is zero.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS = mCONCEPTOS

            Dim cDIAS = CONCEPTOS.Item("02C")
            If cDIAS.Capturado Then
                If Not (cDIAS.Cap1 = 0) Then
                    CONCEPTOS.Item("DIASM").Total = cDIAS.Cap1
                    cDIAS.Total = cDIAS.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (cDIAS.Cap2 = 0) Then
                    cDIAS.Total = cDIAS.Cap2
                ElseIf Not (cDIAS.Cap3 = 0) Then
                    cDIAS.Total = cDIAS.Cap3
                Else
                    cDIAS.Total = 0
                End If
            Else
                cDIAS.Cap1 = CONCEPTOS.Item("DIASM").Total
                cDIAS.Total = CONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            cDIAS.Exento = 0
            cDIAS.Gravado = cDIAS.Total - cDIAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern, using DIAST as the companion day counter, priced at the current
    ''' SueldoDiario.
    ''' </summary>
    Public Function p_02D_IncapRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            Dim cDIAS = CONCEPTOS.Item("02D")
            If cDIAS.Capturado Then
                If Not (cDIAS.Cap1 = 0) Then
                    CONCEPTOS.Item("DIAST").Total = cDIAS.Cap1
                    cDIAS.Total = cDIAS.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (cDIAS.Cap2 = 0) Then
                    cDIAS.Total = cDIAS.Cap2
                ElseIf Not (cDIAS.Cap3 = 0) Then
                    cDIAS.Total = cDIAS.Cap3
                Else
                    cDIAS.Total = 0
                End If
            Else
                cDIAS.Cap1 = CONCEPTOS.Item("DIAST").Total

                cDIAS.Total = CONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            cDIAS.Exento = 0
            cDIAS.Gravado = cDIAS.Total - cDIAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern, using DIASO as the companion day counter. A captured Cap1 replaces
    ''' DIASO's Total rather than adding to it.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS = mCONCEPTOS

            Dim cDIAS = CONCEPTOS.Item("02E")
            If cDIAS.Capturado Then
                If Not (cDIAS.Cap1 = 0) Then
                    CONCEPTOS.Item("DIASO").Total = cDIAS.Cap1
                    cDIAS.Total = cDIAS.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (cDIAS.Cap2 = 0) Then
                    cDIAS.Total = cDIAS.Cap2
                ElseIf Not (cDIAS.Cap3 = 0) Then
                    cDIAS.Total = cDIAS.Cap3
                Else
                    cDIAS.Total = 0
                End If
            Else
                cDIAS.Cap1 = CONCEPTOS.Item("DIASO").Total

                cDIAS.Total = CONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            cDIAS.Exento = 0
            cDIAS.Gravado = cDIAS.Total - cDIAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern, using DIASP as the companion day counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            Dim cDIAS = CONCEPTOS.Item("02F")
            If cDIAS.Capturado Then
                If Not (cDIAS.Cap1 = 0) Then
                    CONCEPTOS.Item("DIASP").Total = cDIAS.Cap1
                    cDIAS.Total = cDIAS.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (cDIAS.Cap2 = 0) Then
                    cDIAS.Total = cDIAS.Cap2
                ElseIf Not (cDIAS.Cap3 = 0) Then
                    cDIAS.Total = cDIAS.Cap3
                Else
                    cDIAS.Total = 0
                End If
            Else
                cDIAS.Cap1 = CONCEPTOS.Item("DIASP").Total

                cDIAS.Total = CONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            cDIAS.Exento = 0
            cDIAS.Gravado = cDIAS.Total - cDIAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other deduction routines, captured Cap1 days, Cap2 hours and Cap3 minutes are all
    ''' summed, not chosen by precedence. An hour is SueldoDiario / 8 and a minute is that / 60.
    ''' With SueldoDiario 400, 2 hours and 30 minutes: -100 + -25 = -125. DIASR is reset to zero
    ''' first, so it holds only the captured days, or zero when only hours or minutes were entered.
    ''' </summary>
    Public Function p_02G_Retardos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS = mCONCEPTOS

            Dim cDIAS = CONCEPTOS.Item("02G")
            If cDIAS.Capturado Then
                mCONCEPTOS.Item("DIASR").Total = 0
                Dim lTotal1 As Double = 0, lTotal2 As Double = 0, lTotal3 As Double = 0
                If Not (cDIAS.Cap1 = 0) Then
                    mCONCEPTOS.Item("DIASR").Total = cDIAS.Cap1
                    lTotal1 = cDIAS.Cap1 * mTRABAJADOR.SueldoDiario * -1
                End If
                If Not (cDIAS.Cap2 = 0) Then
                    lTotal2 = cDIAS.Cap2 * (mTRABAJADOR.SueldoDiario / 8) * -1
                End If
                If Not (cDIAS.Cap3 = 0) Then
                    lTotal3 = cDIAS.Cap3 * (mTRABAJADOR.SueldoDiario / 8 / 60) * -1
                End If
                cDIAS.Total = lTotal1 + lTotal2 + lTotal3
            Else
                ' When not captured, only whole days from DIASR are deducted; hours and minutes
                ' have no companion counter.
                cDIAS.Cap1 = CONCEPTOS.Item("DIASR").Total
                cDIAS.Total = CONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            cDIAS.Exento = 0
            cDIAS.Gravado = cDIAS.Total - cDIAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern, using DIASS as the companion day counter.
    ''' </summary>
    Public Function p_02H_Suspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            Dim cDIAS = CONCEPTOS.Item("02H")
            If cDIAS.Capturado Then
                If Not (cDIAS.Cap1 = 0) Then
                    CONCEPTOS.Item("DIASS").Total = cDIAS.Cap1
                    cDIAS.Total = cDIAS.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (cDIAS.Cap2 = 0) Then
                    cDIAS.Total = cDIAS.Cap2
                ElseIf Not (cDIAS.Cap3 = 0) Then
                    cDIAS.Total = cDIAS.Cap3
                Else
                    cDIAS.Total = 0
                End If
            Else
                cDIAS.Cap1 = CONCEPTOS.Item("DIASS").Total

                cDIAS.Total = CONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            cDIAS.Exento = 0
            cDIAS.Gravado = cDIAS.Total - cDIAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 days give a negative amount, as in the other permission routines. The
    ''' uncaptured path multiplies DIASC days by SueldoDiario without negating, so its Total is
    ''' positive.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS = mCONCEPTOS

            Dim cDIAS = CONCEPTOS.Item("02I")
            If cDIAS.Capturado Then
                If Not (cDIAS.Cap1 = 0) Then
                    CONCEPTOS.Item("DIASC").Total = cDIAS.Cap1
                    cDIAS.Total = cDIAS.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (cDIAS.Cap2 = 0) Then
                    cDIAS.Total = cDIAS.Cap2
                ElseIf Not (cDIAS.Cap3 = 0) Then
                    cDIAS.Total = cDIAS.Cap3
                Else
                    cDIAS.Total = 0
                End If
            Else
                cDIAS.Cap1 = CONCEPTOS.Item("DIASC").Total

                cDIAS.Total = CONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If
            cDIAS.Exento = 0
            cDIAS.Gravado = cDIAS.Total - cDIAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is taken as the amount itself, not as days. When not captured, DPXP days
    ''' × SueldoDiario give a positive amount. Nothing is written back to DPXP, and nothing is added
    ''' to PGR1.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS = mCONCEPTOS

            Dim cDIAS = CONCEPTOS.Item("02P")
            If cDIAS.Capturado Then
                cDIAS.Total = cDIAS.Cap1
            Else
                cDIAS.Cap1 = CONCEPTOS.Item("DPXP").Total
                cDIAS.Total = CONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            cDIAS.Exento = 0
            cDIAS.Gravado = cDIAS.Total - cDIAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as the paternity routine, with DMAT supplying the days when nothing was captured and
    ''' Cap1 as a direct amount when captured.
    ''' </summary>
    Public Function p_02Q_PermisoMatrimonio(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS = mCONCEPTOS

            Dim cDIAS = CONCEPTOS.Item("02Q")
            If cDIAS.Capturado Then
                cDIAS.Total = cDIAS.Cap1
            Else
                cDIAS.Cap1 = CONCEPTOS.Item("DMAT").Total
                cDIAS.Total = CONCEPTOS.Item("DMAT").Total * mTRABAJADOR.SueldoDiario
            End If
            cDIAS.Exento = 0
            cDIAS.Gravado = cDIAS.Total - cDIAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02Q_PermisoMatrimonio : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as the paternity routine, with DDEF supplying the days when nothing was captured.
    ''' </summary>
    Public Function p_02S_PermisoDefunsion(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS = mCONCEPTOS

            Dim cDIAS = CONCEPTOS.Item("02S")
            If cDIAS.Capturado Then
                cDIAS.Total = cDIAS.Cap1
            Else
                cDIAS.Cap1 = CONCEPTOS.Item("DDEF").Total
                cDIAS.Total = CONCEPTOS.Item("DDEF").Total * mTRABAJADOR.SueldoDiario
            End If
            cDIAS.Exento = 0
            cDIAS.Gravado = cDIAS.Total - cDIAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02S_PermisoDefunsion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 is an hour count priced at SueldoDiario / 8 and negated, e.g. 3 hours at 400 →
    ''' -150. When not captured, Total is left as it already was.
    ''' </summary>
    Public Function p_02T_Permiso_Por_Horas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR = mTRABAJADOR

            If CONCEPTOS.Item("02T").Capturado Then _
              CONCEPTOS.Item("02T").Total = (TRABAJADOR.SueldoDiario) / 8 * CONCEPTOS.Item("02T").Cap1 * -1

            CONCEPTOS.Item("02T").Exento = 0
            CONCEPTOS.Item("02T").Gravado = CONCEPTOS.Item("02T").Total - CONCEPTOS.Item("02T").Exento
        Catch ex As Exception
            MessageBox.Show("p_02T_Permiso_Por_Horas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-for-vacation deduction, same precedence pattern, using DIASX as the companion day
    ''' counter. The Capturado = True comparison behaves like the plain Capturado test used
    ''' elsewhere.
    ''' </summary>
    Public Function p_02J_DescansoXVac(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR = mTRABAJADOR

            Dim cDIAS = CONCEPTOS.Item("02J")
            If cDIAS.Capturado = True Then
                If Not (cDIAS.Cap1 = 0) Then
                    CONCEPTOS.Item("DIASX").Total = cDIAS.Cap1
                    cDIAS.Total = cDIAS.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (cDIAS.Cap2 = 0) Then
                    cDIAS.Total = cDIAS.Cap2
                ElseIf Not (cDIAS.Cap3 = 0) Then
                    cDIAS.Total = cDIAS.Cap3
                Else
                    cDIAS.Total = 0
                End If
            Else
                cDIAS.Cap1 = CONCEPTOS.Item("DIASX").Total
                cDIAS.Total = CONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            cDIAS.Exento = 0
            cDIAS.Gravado = cDIAS.Total - cDIAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' No Capturado test: the first non-zero of Cap1, Cap2 and Cap3 becomes Total. When all three
    ''' are zero, Total keeps its previous value, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            If Not (CONCEPTOS.Item("03").Cap1 = 0) Then
                CONCEPTOS.Item("03").Total = CONCEPTOS.Item("03").Cap1
            ElseIf Not (CONCEPTOS.Item("03").Cap2 = 0) Then
                CONCEPTOS.Item("03").Total = CONCEPTOS.Item("03").Cap2
            ElseIf Not (CONCEPTOS.Item("03").Cap3 = 0) Then
                CONCEPTOS.Item("03").Total = CONCEPTOS.Item("03").Cap3
            End If

            CONCEPTOS.Item("PGR1").Total += (CONCEPTOS.Item("03").Total)
            CONCEPTOS.Item("03").Exento = 0
            CONCEPTOS.Item("03").Gravado = CONCEPTOS.Item("03").Total - CONCEPTOS.Item("03").Exento
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to zero first, so an uncaptured run always yields zero. Captured Cap1 hours
    ''' are priced at SueldoDiario / 8 with no premium, plus Cap2 as an extra amount. With
    ''' SueldoDiario 400, 4 hours and Cap2 50: 200 + 50 = 250. The result is not added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO

            CONCEPTOS.Item("04").Total = 0
            If CONCEPTOS.Item("04").Capturado Then
                CONCEPTOS.Item("04").Total = TRABAJADOR.SueldoDiario / 8 * CONCEPTOS.Item("04").Cap1
                CONCEPTOS.Item("04").Total += (CONCEPTOS.Item("04").Cap2)
            End If
            CONCEPTOS.Item("04").Exento = 0
            CONCEPTOS.Item("04").Gravado = CONCEPTOS.Item("04").Total - CONCEPTOS.Item("04").Exento
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
