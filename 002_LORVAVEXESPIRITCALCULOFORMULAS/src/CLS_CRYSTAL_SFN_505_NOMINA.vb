' Computes the earnings and absence concepts of a payroll run on a shared concepts collection that
' is keyed by concept code. Each method works on its own concept in one of two ways: it uses
' values captured by hand (Capturado, Cap1 to Cap3), or it falls back to a day count held in
' another concept, and it sets Total. Each method then sets Exento to zero and Gravado to Total
' minus Exento. Several methods add their Total into the "PGR1" accumulator, and several write day
' counts (DNOM, SEPD, DIASF and others) that are later read back, so the call order matters.
' Errors are only shown in a message box, and every method returns Nothing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.FORMULAS


Partial Public Class CLS_CRYSTAL_SFN_505
    Implements I_FORMULARIO

    Private OPERACION As String

#Region "FORMULAS_PARA_IMPRIMIR_NOMINAS"

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Calculo de sueldo
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String)
        Try
            Dim collConceptos As CLS_COLLECTION_CONCEPTOS
            Dim trabajador As CLS_TRABAJADORc
            Dim periodo As CLS_PERIODO

            collConceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO

            ' A captured salary takes its first non-zero input. Cap1 is a day count multiplied by
            ' the daily salary, and Cap2 is an amount used as is. For example, Cap1 = 15 and
            ' SueldoDiario = 200 give Total 3000, and DNOM is set to 15.
            If collConceptos.Item("01").Capturado = True _
            Then
                If collConceptos.Item("01").Cap1 <> 0 _
                Then
                    ' DNOM is assigned here rather than added to, so it must run before
                    ' p_02_SeptimoDia, which adds its rest days to DNOM; in the other order the
                    ' rest days would be lost.
                    collConceptos.Item("DNOM").Total = collConceptos.Item("01").Cap1
                    collConceptos.Item("01").Total = (trabajador.SueldoDiario * collConceptos.Item("01").Cap1)

                ElseIf collConceptos.Item("01").Cap2 <> 0 _
                Then
                    collConceptos.Item("01").Total = (collConceptos.Item("01").Cap2)

                Else
                    collConceptos.Item("01").Total = 0
                End If

            Else
                ' When nothing was captured, the day count comes from DVIG.Total and is stored in
                ' Cap1 so the concept shows its days. For example, DVIG.Total = 7 at a daily
                ' salary of 250 gives 1750.
                If collConceptos.Item("DVIG").Capturado = True _
                Then
                    collConceptos.Item("01").Cap1 = collConceptos.Item("DVIG").Total
                    collConceptos.Item("01").Total = (trabajador.SueldoDiario * collConceptos.Item("01").Cap1)

                Else
                    collConceptos.Item("01").Cap1 = collConceptos.Item("DVIG").Total
                    collConceptos.Item("01").Total = (trabajador.SueldoDiario * collConceptos.Item("01").Cap1)
                End If
            End If

            ' With Exento fixed at zero, the whole salary counts as Gravado.
            collConceptos.Item("01").Exento = 0.0
            collConceptos.Item("01").Gravado = collConceptos.Item("01").Total - collConceptos.Item("01").Exento

            ' PGR1 only grows, so calling this twice for the same worker adds the salary twice.
            collConceptos.Item("PGR1").Total += collConceptos.Item("01").Total

        Catch ex As Exception
            ' Any exception is reported and swallowed, so fields assigned before the failure keep
            ' their new values and later steps are skipped.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculo de honorarios de los trabajadores
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' A captured fee uses Cap1 as the amount; otherwise the worker's full monthly
                ' salary is used, with no day proration.
                If .Item("01A").Capturado = True _
                Then
                    .Item("01A").Total = .Item("01A").Cap1

                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If

                ' PGR1 is updated before Exento and Gravado, which is harmless because Total is
                ' already final at this point.
                .Item("PGR1").Total += .Item("01A").Total

                .Item("01A").Exento = 0.0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try

    End Function

    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' When 01B is not captured, Total is left with whatever it already held, and that
                ' value is still added to PGR1 below.
                If .Item("01B").Capturado = True _
                Then
                    .Item("01B").Total = .Item("01B").Cap1

                End If

                .Item("PGR1").Total += .Item("01B").Total

                .Item("01B").Exento = 0.0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try

    End Function

    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' mCONCEPTOS("02") uses the collection's default member, the same lookup as Item("02")
            ' elsewhere.
            With mCONCEPTOS("02")

                'PRIMERO VERIFICO SI FUE NOMINA
                If .Capturado = True Then

                    ' Cap1 holds rest days priced at the daily salary. Those days are added to the
                    ' DNOM set by p_01_Sueldo and recorded alone in SEPD. For example, one day at
                    ' 200 gives Total 200 and moves DNOM from 15 to 16.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1

                    ' Without days, the first non-zero of Cap2 or Cap3 is taken as a ready amount.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3

                    Else
                        .Total = 0
                    End If

                    'AHORA VERIFICO SI FUE VIGENCIA
                Else
                    ' The global PagoVigencia setting picks where the fallback rest-day count
                    ' comes from. "NO" reads SEPD.Cap1, and any other value reads SEPD.Total,
                    ' which the captured branch above fills.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        .Cap1 = mCONCEPTOS("SEPD").Cap1

                    Else

                        .Cap1 = mCONCEPTOS("SEPD").Total

                    End If

                    ' The fallback day count is priced at the daily salary, the same way as the
                    ' captured case.
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                End If

                ' Unlike the salary, the rest-day amount is not added to PGR1.
                mCONCEPTOS("02").Exento = 0.0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02A")

                ' Captured days are stored in DIASF for reuse, and the amount is negated to act as
                ' a discount. For example, 2 days at 200 give -400. Cap2 and Cap3 amounts are
                ' taken as given, with no change of sign.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the days already in DIASF are copied into Cap1 and priced
                    ' as a negative amount, days times daily salary.
                    .Cap1 = mCONCEPTOS("DIASF").Total

                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02B")
                ' Same capture rules as p_02A_FaltaInjust; the captured day count is kept in
                ' DINCAP, and only the Cap1 path is negated.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
                    ' The fallback reads DINCAP, so this result depends on whatever set that
                    ' concept earlier in the run.
                    .Cap1 = mCONCEPTOS("DINCAP").Total

                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02C")
                ' Follows the p_02A_FaltaInjust pattern with DIASM as the day store. Cap1 days
                ' become a negative amount, for example 5 days at 180 give -900.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' Fallback days from DIASM are copied into Cap1 and negated once priced.
                    .Cap1 = mCONCEPTOS("DIASM").Total

                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02D")
                ' Same negative-day pattern, with DIAST holding the captured day count for the
                ' fallback.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' A zero DIAST gives Total 0, so nothing is discounted when no days were
                    ' recorded.
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02E")
                ' Same pattern with DIASO as the day store; the Cap1 days are discounted at the
                ' daily salary.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
                    ' The fallback prices the DIASO days as a negative amount.
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02F")
                ' Same pattern with DIASP as the day store; each captured day subtracts one daily
                ' salary.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The fallback reads DIASP and negates the priced amount.
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02G")
                ' Same pattern with DIASR. The Cap1 value is treated as whole days at the daily
                ' salary, negated.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
                    ' The fallback prices the DIASR days as a negative amount.
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02H")
                ' Same pattern with DIASS as the day store, giving a negative amount for Cap1
                ' days.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
                    ' The fallback reads DIASS, so the day count stays the same whether it was
                    ' captured now or stored before.
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02I")
                ' Unlike the other absence concepts, these days are paid. The amount is positive,
                ' for example 3 days at 200 give 600, and DIASC keeps the day count.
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
                    ' The fallback reads DIASC and prices it without negation.
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02P")
                ' When captured, Cap1 is an amount rather than a day count; Cap2 and Cap3 are
                ' ignored, and a zero Cap1 gives Total 0.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then

                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the DPXP day count is priced at the daily salary as a
                    ' positive amount and shown in Cap1.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02J")
                ' Same negative-day pattern, with DIASX storing the days for the fallback.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
                    ' The fallback reads DIASX and negates the priced amount.
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Commissions skip the Capturado check. The first non-zero of Cap1, Cap2 or Cap3
                ' wins, and when all three are zero Total keeps its previous value.
                If .Item("03").Cap1 <> 0 _
                Then
                    .Item("03").Total = .Item("03").Cap1

                ElseIf .Item("03").Cap2 <> 0 _
                Then
                    .Item("03").Total = .Item("03").Cap2

                ElseIf .Item("03").Cap3 <> 0 _
                Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' The commission total is added to PGR1 after it is chosen, so an unchanged old
                ' Total is counted too.
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim collConceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO

        Dim Costo_Total_Cuartos As Double
        Dim Total_Cuartos As Integer

        Dim rCon As DataTable = New DataTable()
        Dim rTrab As DataRow

        Try

            collConceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO

            Costo_Total_Cuartos = 0.0
            Total_Cuartos = 0

            ' Total is cleared first, so the non-captured path leaves zero when the query returns
            ' Nothing.
            collConceptos.Item("04").Total = 0.0

            If collConceptos.Item("04").Capturado = True Then
                ' When captured, Cap1 is a room count priced at the global CuartosExtras rate, and
                ' Cap2 is an extra amount on top. For example, 4 rooms at 50 plus 30 give 230.
                collConceptos.Item("04").Total = collConceptos.Item("04").Cap1 * gPARAMS02.CuartosExtras
                collConceptos.Item("04").Total += collConceptos.Item("04").Cap2
            Else

                ' The lookup receives the trimmed company and worker keys, the period's start and
                ' end dates, the rate and the upper-cased form key. Only the first returned row is
                ' used.
                rCon = CLS_CALCULO.CalculoCuartosExtras(trabajador.ClaveCompania.Trim, trabajador.Clave.Trim, periodo.FechaInicial, periodo.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                If Not rCon Is Nothing Then

                    If rCon.Rows.Count > 0 Then

                        rTrab = rCon.Rows(0)

                        ' IIf evaluates both branches, and a DBNull column becomes 0 instead of
                        ' failing the conversion.
                        Costo_Total_Cuartos = IIf(Not IsDBNull(rTrab("COSTO_TOTAL")), rTrab("COSTO_TOTAL"), 0)
                        Total_Cuartos = IIf(Not IsDBNull(rTrab("TOTAL_CUARTOS")), rTrab("TOTAL_CUARTOS"), 0)

                    End If
                    ' A table with no rows still resets Cap1 and Total to zero from the initial
                    ' values. A table that is Nothing leaves Cap1 as it was.
                    collConceptos.Item("04").Cap1 = Total_Cuartos

                    collConceptos.Item("04").Total = Costo_Total_Cuartos

                End If


            End If

            ' Whichever path ran, the final room cost is added to PGR1 once, and Exento stays
            ' zero.
            collConceptos.Item("PGR1").Total += collConceptos.Item("04").Total
            collConceptos.Item("04").Exento = 0.0
            collConceptos.Item("04").Gravado = collConceptos.Item("04").Total - collConceptos.Item("04").Exento

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
