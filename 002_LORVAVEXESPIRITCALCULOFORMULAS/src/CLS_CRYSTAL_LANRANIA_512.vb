' Computes salary, leave and extra-room payroll concepts for one worker and period by reading and
' writing entries of a shared concept collection keyed by string codes. Each method sets its own
' concept's Total and then sets Exento to 0, so Gravado always equals Total. Leave concepts share
' day counters (DNOM, SEPD, DIASF, DINCAP and others) with other entries: the captured path writes
' the counter and the non-captured path reads it, so whatever fills a counter must run before the
' method that reads it. Salary-type concepts (01, 01A, 01B, 03, 04) also add their Total into the
' PGR1 accumulator with +=. Errors are caught and shown in a message box instead of being
' rethrown.
Imports System.Windows.Forms
Imports Espirit.Dao
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODULO_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.MOTOR_DE_CALCULO
Imports LORVAVEX.ESPIRIT.MODULO_PRM_NOMINAS.ESTADISTICOS
Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

    Dim OPERACION As String

#Region "PUBLIC Methods"

    'CLAVE #01 = "SUELDO"
#Region "Deprecated"
    ''' <summary>
    ''' Base salary for concept 01. When captured, Cap1 is a day count paid at the daily salary, for
    ''' example 15 days at 300 gives 4500, DNOM becomes 15 and PGR1 grows by 4500. When Cap1 is 0,
    ''' Cap2 is taken as the amount, and with both 0 the Total is 0. When not captured, the days
    ''' come from DVIG.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String)
                                  'Implements I_FORMULARIO.P_01_Sueldo

        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    If .Item("01").Capturado Then '-- SI EL SUELDO SE CAPTURO
                        If .Item("01").Cap1 <> 0 Then 'CALCULO DE DIAS
                            ' DNOM is assigned here, not added to, so any value it held is
                            ' replaced. p_02_SeptimoDia later adds its days with +=, so it must
                            ' run after this method for DNOM to hold both counts.
                            .Item("DNOM").Total = .Item("01").Cap1 '-- CONSERVA LOS DIAS REALES
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then 'CALCULO DE HORAS
                            ' Cap2 is used as the amount itself, with no daily-salary
                            ' multiplication.
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else '-- POR BOUCHER
                        ' Both sides of this test copy DVIG's Total into Cap1, so Cap1 ends up
                        ' showing the days that were paid, whether DVIG was captured or not.
                        If .Item("DVIG").Capturado Then 'DIAS PAGADOS
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If
                    ' With Exento forced to 0, the whole salary is treated as taxable (Gravado =
                    ' Total).
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento


                    ' PGR1 is accumulated rather than set, so calling this method twice in one run
                    ' adds the salary twice.
                    .Item("PGR1").Total += .Item("01").Total


                End With
            End With

        Catch ex As Exception
            ' Any assignments made before the exception stay in place. The function returns
            ' nothing to the caller, so callers learn of the failure only through the message box.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function
#End Region
    'CLAVE #01A = "Honorarios"
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                  'Implements I_FORMULARIO.P_01A_Honorarios

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured Cap1 is the fee amount itself, while the non-captured path uses
                    ' the worker's monthly salary rather than a daily rate times days.
                    If mCONCEPTOS.Item("01A").Capturado Then '-- SI EL SUELDO SE CAPTURO
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else '-- POR BOUCHER
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                    ' Adding to PGR1 before Exento and Gravado are set is harmless, because the
                    ' amount added is Total alone.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                    mCONCEPTOS.Item("01A").Exento = 0
                    mCONCEPTOS.Item("01A").Gravado = mCONCEPTOS.Item("01A").Total - mCONCEPTOS.Item("01A").Exento
                End With

            End With
        Catch e As Exception
            MessageBox.Show("p_01A_Honorarios : " & e.Message)
        End Try

    End Function

#Region "Deprecated"
    'CLAVE #01B = "Honorarios Asimilables"
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                          'Implements I_FORMULARIO.P_01B_HonorariosAsimilables

        Try
            ' When 01B is not captured, Total is not reset here, so whatever value it already
            ' holds is what gets added to PGR1 and made taxable.
            With mCONCEPTOS
                '-- SI EL SUELDO SE CAPTURO
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With

        Catch e As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & e.Message)
        End Try

    End Function
#End Region
    'CLAVE #02 = "SEPTIMO DIA"
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                          'Implements I_FORMULARIO.P_02_SeptimoDia

        Try
            ' Seventh-day pay. When captured with Cap1 days, the amount is days times the daily
            ' salary: 1 day at 300 gives 300, DNOM goes from 15 to 16, and SEPD's Total is set to
            ' 1. Otherwise Cap2 or Cap3 is taken as the amount. Unlike concept 01, this Total is
            ' not added to PGR1.
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        '-- SI EL SUELDO SE CAPTURO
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
                    '-- POR BOUCHER
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' The PagoVigencia parameter picks the day source. With "NO" the days come
                        ' from SEPD's Cap1; with any other value they come from SEPD's Total.
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch e As Exception
            MessageBox.Show("p_02_SeptimoDia : " & e.Message)
        End Try

    End Function
    'CLAVE #02A = "FALTA INJUSTIFICADA"
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                         'Implements I_FORMULARIO.P_02A_FaltaInjust

        Try
            ' Unjustified absence, stored as a negative amount. When captured, Cap1 days go into
            ' DIASF and are valued at the daily salary and negated: 2 days at 300 gives -600. Cap2
            ' and Cap3 are taken as they are and are not negated, so a captured amount must
            ' already carry its sign.
            With mCONCEPTOS("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1 '-- '-- SI EL SUELDO SE CAPTURO
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 is filled from DIASF so it shows the days behind the deduction. Both
                    ' sides of the 15-day test below compute the same negative amount.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    '-- POR BOUCHER
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        .Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch e As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & e.Message)
        End Try

    End Function
    'CLAVE #02B = "INCAPACIDAD-ENF. GRAL"
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                 'Implements I_FORMULARIO.P_02B_IncapEG

        Try
            ' Illness incapacity follows the same pattern as 02A, with DINCAP as the day counter.
            ' Captured Cap1 days are negated at the daily salary, Cap2 and Cap3 are used
            ' unchanged, and the non-captured path reads DINCAP. The result does not go into PGR1.
            With mCONCEPTOS("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1 '-- '-- SI EL SUELDO SE CAPTURO
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = (mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch e As Exception
            MessageBox.Show("p_02B_IncapEG : " & e.Message)
        End Try

    End Function
    'CLAVE #02C = "INCAPACIDAD MATERNIDAD"
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                         'Implements I_FORMULARIO.P_02C_IncapMaternidad

        Try
            ' Maternity incapacity follows the same pattern, with DIASM as the day counter. For
            ' example, 7 captured days at 300 store 7 in DIASM and a Total of -2100.
            With mCONCEPTOS("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1 '-- '-- SI EL SUELDO SE CAPTURO
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = (mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch e As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & e.Message)
        End Try

    End Function
    'CLAVE #02D = "INCAPACIDAD RIESGO DE TRABAJO"
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                 'Implements I_FORMULARIO.p_02D_IncapRT

        Try
            ' Work-risk incapacity follows the same pattern, with DIAST as the counter. When not
            ' captured and DIAST is 0, the result is 0 days and a Total of 0.
            With mCONCEPTOS("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1 '-- '-- SI EL SUELDO SE CAPTURO
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = (mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch e As Exception
            MessageBox.Show("p_02D_IncapRT : " & e.Message)
        End Try

    End Function
    'CLAVE #02E = "PERMISO SOLIDARIO"
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                         'Implements I_FORMULARIO.P_02E_PermisoSolidario

        Try
            ' Solidarity leave follows the same negative-days pattern, with DIASO as the counter
            ' that is written on capture and read otherwise.
            With mCONCEPTOS("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1 '-- '-- SI EL SUELDO SE CAPTURO
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = (mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch e As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & e.Message)
        End Try

    End Function
    'CLAVE #02F = "PERMISO SIN SUELDO"
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                         'Implements I_FORMULARIO.P_02F_PermisoSSueldo

        Try
            ' Unpaid leave follows the same pattern, with DIASP as the counter. For example, 3
            ' days at 250 give -750.
            With mCONCEPTOS("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1 '-- '-- SI EL SUELDO SE CAPTURO
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = (mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch e As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & e.Message)
        End Try

    End Function
    'CLAVE #02G = "RETARDOS"
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                 'Implements I_FORMULARIO.P_02G_Retardos

        Try
            ' Late arrivals follow the same pattern, with DIASR as the counter. The counter is
            ' multiplied by the full daily salary, so DIASR must already be in day units.
            With mCONCEPTOS("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1 '-- '-- SI EL SUELDO SE CAPTURO
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = (mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch e As Exception
            MessageBox.Show("p_02G_Retardos : " & e.Message)
        End Try

    End Function
    'CLAVE #02H = "SUSPENDIDO"
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                 'Implements I_FORMULARIO.P_02H_Suspendido

        Try
            ' Suspension follows the same pattern, with DIASS as the counter that is written on
            ' capture and read otherwise.
            With mCONCEPTOS("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1 '-- '-- SI EL SUELDO SE CAPTURO
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = (mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch e As Exception
            MessageBox.Show("p_02H_Suspendido : " & e.Message)
        End Try

    End Function
    'CLAVE #02I = "PERMISO CON SUELDO"
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                     'Implements I_FORMULARIO.P_02I_PermisoCSueldo
        ' Paid leave, with DIASC as the day counter. The captured Cap1 path writes the days to
        ' DIASC and values them positively at the daily salary.
        Try
            With mCONCEPTOS("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        '-- SI EL SUELDO SE CAPTURO
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 are taken as direct amounts, just as in the leave
                        ' deductions, but here the Cap1 path is also positive.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Not captured: Cap1 mirrors DIASC, for example 3 days at 300 gives 900. This
                    ' amount is positive, unlike the deduction-style leaves, and it is not added
                    ' to PGR1.
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = (mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch e As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & e.Message)
        End Try

    End Function
    'CLAVE #02P = "PERMISO PATERNIDAD"
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                     'Implements I_FORMULARIO.P_02P_PermisoPaternidad
        ' Paternity leave. Unlike the other leave concepts, a captured Cap1 is taken as the
        ' amount itself, and DPXP is not updated. When not captured, the days in DPXP are paid
        ' at the daily salary as a positive amount.
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        '-- SI EL SUELDO SE CAPTURO
                        .Total = .Cap1
                    Else
                        ' Cap2 and Cap3 are ignored for paternity leave, so a captured entry with
                        ' Cap1 at 0 yields 0.
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = (mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch e As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & e.Message)
        End Try

    End Function

    'CLAVE #02J = "DESCANSO X VACACIONES"
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                     'Implements I_FORMULARIO.P_02J_DescansoXVac

        Try
            ' Vacation rest follows the same negative-days pattern, with DIASX as the counter. For
            ' example, 5 captured days at 300 store 5 in DIASX and a Total of -1500.
            With mCONCEPTOS("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1 '-- '-- SI EL SUELDO SE CAPTURO
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = (mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch e As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & e.Message)
        End Try

    End Function

#Region "Deprecated"
    'CLAVE #03 = "COMISIONES"
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                    'Implements I_FORMULARIO.P_03_Comisiones

        Try
            ' Commissions have no Capturado check. The first non-zero of Cap1, Cap2 and Cap3
            ' becomes the amount, for example Cap1 0 and Cap2 1200 gives 1200. When all three are
            ' 0, Total keeps its earlier value, and that value still goes into PGR1.
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With


        Catch e As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & e.Message)
        End Try

    End Function
#End Region

    'CLAVE #04 = "CUARTOS EXTRAS"
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
                                    'Implements I_FORMULARIO.P_04_CuartosExtras


        Dim TABLA_CUARTOS As New DataTable

        ' Extra rooms come either from captured quantities or from a database lookup for the
        ' period, and the result always feeds PGR1.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Resetting Total first means that a lookup returning no table leaves 0,
                    ' rather than a stale amount, to be added into PGR1.
                    mCONCEPTOS.Item("04").Total = 0
                    If mCONCEPTOS.Item("04").Capturado = True Then

                        ' The captured count is priced at the CuartosExtras rate, and Cap2 is
                        ' added on top as a flat amount. For example, 3 rooms at 150 plus 100
                        ' gives 550.
                        mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                        mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2

                    Else
                        ' The lookup is keyed by the trimmed company and worker keys, the period
                        ' dates, the room rate and the upper-cased form key. Only the first
                        ' returned row is read below.
                        TABLA_CUARTOS = CLS_CALCULO.CalculoCuartosExtras(.ClaveCompania.Trim(),
                                                                  .Clave.Trim(),
                                                                  mPERIODO.FechaInicial,
                                                                  mPERIODO.FechaFinal,
                                                                  gPARAMS02.CuartosExtras,
                                                                  gPARAMS02.ClaveFormulario.ToUpper.Trim)

                        Dim ROW As DataRow
                        Dim COSTO_TOTAL As Double = 0.0
                        Dim TOTAL_CUARTOS As Integer = 0

                        ' When no table comes back, Cap1 keeps its earlier value and Total stays
                        ' 0. An empty table sets both Cap1 and Total to 0.
                        If TABLA_CUARTOS IsNot Nothing Then
                            If TABLA_CUARTOS.Rows.Count > 0 Then
                                ROW = TABLA_CUARTOS.Rows(0)
                                ' Null columns become 0. IIf evaluates both arguments, and the
                                ' Object it returns is converted implicitly to Double and to
                                ' Integer.
                                COSTO_TOTAL = IIf(Not IsDBNull(ROW("COSTO_TOTAL")), ROW("COSTO_TOTAL"), 0)
                                TOTAL_CUARTOS = IIf(Not IsDBNull(ROW("TOTAL_CUARTOS")), ROW("TOTAL_CUARTOS"), 0)
                            End If
                            mCONCEPTOS.Item("04").Cap1 = TOTAL_CUARTOS
                            mCONCEPTOS.Item("04").Total = COSTO_TOTAL
                        End If
                    End If
                End With

                ' This sits outside the inner With, so both the captured and the looked-up amount
                ' are added to PGR1 once per call.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch e As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & e.Message)
        End Try

    End Function



#End Region



End Class
