' Computes payroll concept amounts for one worker in one period. Each public function works on one
' concept in the CLS_COLLECTION_CONCEPTOS passed in: it reads the concept's captured values
' (Capturado, Cap1 to Cap3), sets its Total, then sets Exento to zero so that Gravado equals
' Total. The functions share state only through that collection. Day-count concepts such as DNOM,
' SEPD, DIASF and DINCAP are read or written by more than one function, and PGR1 is increased with
' += by the salary, fee, commission and extra-room functions, so each of these must run once per
' calculation. No function assigns a return value, and each catches its own exceptions and shows
' them in a message box.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.Calculo
Imports LORVAVEX.ZALBENO.CALCULO.CONSTANTES
Imports LORVAVEX.ZALBENO.CALCULO.MOD_GENERIC
Imports ConsoftLogic
Imports ConsoftLogic.GlbFn
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CALCULO
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_DRATEREL_514
        Implements I_FORMULARIO

        Private OPERACION As String

#Region "FUNCION PARA SUELDO"

        ''' <summary>
        ''' Salary for concept 01. The day count comes from Cap1 when captured, otherwise from DVIG,
        ''' and is multiplied by the daily wage. The result is also added to PGR1, so calling this
        ''' twice on the same collection counts the salary twice.
        ''' </summary>
        Public Overloads Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                              ByVal modo As String) As Object 'Implements I_FORMULARIO.p_01_Sueldo
            Try
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO

                'DIAS NOMINALES
                If CONCEPTOS.Item("01").Capturado Then
                    ' Cap1 is a day count. It replaces DNOM outright (p_02_SeptimoDia later adds
                    ' to DNOM, so this function must run first for DNOM to hold both). For
                    ' example, 7 days at a SueldoDiario of 300 gives DNOM 7 and a Total of 2100.
                    If CONCEPTOS.Item("01").Cap1 <> 0 Then
                        CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("01").Cap1
                        CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                    ElseIf CONCEPTOS.Item("01").Cap2 <> 0 Then
                        ' Cap2 is taken as a ready amount and is not multiplied. DNOM is left
                        ' untouched on this path and on the zero path below.
                        CONCEPTOS.Item("01").Total = CONCEPTOS.Item("01").Cap2
                    Else
                        CONCEPTOS.Item("01").Total = 0
                    End If
                Else
                    ' Whether or not DVIG was captured, its Total is copied into Cap1 as the day
                    ' count and multiplied by the daily wage, so an uncaptured 01 always follows
                    ' DVIG.
                    If CONCEPTOS.Item("DVIG").Capturado Then
                        CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                        CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                    Else
                        CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                        CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                    End If
                End If
                'SE OBTIENE EL GRAVADO Y EXENTO
                CONCEPTOS.Item("01").Exento = 0
                ' With Exento forced to zero, the whole salary counts as taxable.
                CONCEPTOS.Item("01").Gravado = CONCEPTOS.Item("01").Total - CONCEPTOS.Item("01").Exento

                ' PGR1 accumulates the taxable perceptions. This function adds to it rather than
                ' setting it, so PGR1 must be at its starting value before the first contributor
                ' runs.
                CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01").Total

            Catch ex As Exception
                ' On any exception the error is only shown to the user. Values already written to
                ' the collection before the failure stay in place and the function returns
                ' Nothing.
                MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            End Try
        End Function

#End Region

#Region "FUNCION PARA PAGO DE HONORARIOS"

        ''' <summary>
        ''' Fees for concept 01A. A captured Cap1 is the amount; otherwise the worker's full
        ''' SueldoMensual is used whatever the period length. For example, an uncaptured 01A with
        ''' SueldoMensual 9000 adds 9000 to PGR1.
        ''' </summary>
        Public Overloads Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_01A_Honorarios
            Try
                With mCONCEPTOS
                    ' Inside the inner With, the leading dot refers to the worker, which is why
                    ' the concept lookups spell out mCONCEPTOS in full.
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("01A").Capturado Then
                            mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                        Else
                            mCONCEPTOS.Item("01A").Total = .SueldoMensual
                        End If
                        ' The fee is added to PGR1 before Gravado is set. Gravado is not read
                        ' here, so the order has no effect on the sum.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                    End With

                    'SE OBTIENE EL GRAVADO Y EXENTO
                    .Item("01A").Exento = 0
                    .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_01A_Honorarios : " & ex.Message)
            End Try
        End Function

#End Region

#Region "FUNCION PARA PAGO DE HONORARIOS ASIMILABLES"

        ''' <summary>
        ''' Assimilated fees for concept 01B. Only a captured Cap1 replaces Total. When 01B is not
        ''' captured, whatever Total the collection already holds is kept and added to PGR1 as it
        ''' stands.
        ''' </summary>
        Public Overloads Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_01B_HonorariosAsimilables
            Try
                With mCONCEPTOS
                    If .Item("01B").Capturado Then
                        .Item("01B").Total = .Item("01B").Cap1
                    End If
                    ' This runs on both paths, so a Total left over from earlier in the collection
                    ' is still summed into PGR1.
                    .Item("PGR1").Total += .Item("01B").Total

                    'SE OBTIENE EL GRAVADO Y EXENTO
                    .Item("01B").Exento = 0
                    .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
            End Try
        End Function

#End Region

#Region "FUNCION PARA SEPTIMO DIA"

        ''' <summary>
        ''' Seventh-day pay for concept 02. Captured days are paid at the daily wage and recorded in
        ''' DNOM and SEPD; otherwise the days come from SEPD, chosen by a global parameter. Concept
        ''' 02 is not added to PGR1 here.
        ''' </summary>
        Public Overloads Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02_SeptimoDia
            Try

                With mCONCEPTOS.Item("02")
                    If .Capturado Then
                        ' Cap1 days are paid at the daily wage, added to the DNOM count left by
                        ' p_01_Sueldo, and stored as SEPD's Total. For example, 1 day at 300 gives
                        ' a Total of 300 and raises DNOM by 1.
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS.Item("DNOM").Total += .Cap1
                            mCONCEPTOS("SEPD").Total = .Cap1
                        ' Cap2 and then Cap3 are taken as fixed amounts, checked in that order.
                        ' The first nonzero one wins, and neither the day counters nor SEPD
                        ' change.
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' When gPARAMS02.PagoVigencia is exactly "NO", the day count is SEPD's
                        ' Cap1; for any other value it is SEPD's Total. Either way the count is
                        ' multiplied by the daily wage.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Cap1 = mCONCEPTOS("SEPD").Cap1
                        Else
                            .Cap1 = mCONCEPTOS("SEPD").Total
                        End If
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                End With

                'SE OBTIENE EL GRAVADO Y EXENTO
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            Catch ex As Exception
                MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
            End Try
        End Function

#End Region


#Region "FUNCION PARA FJ"

        ''' <summary>
        ''' Unjustified absences for concept 02A, stored as a negative amount. Captured Cap1 days
        ''' are written to DIASF and charged at the daily wage. An uncaptured concept instead takes
        ''' its days from DIASF.
        ''' </summary>
        Public Overloads Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02A_FaltaInjust
            Try
                With mCONCEPTOS.Item("02A")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DIASF").Total = .Cap1
                            ' The product is negated so the absence reduces pay. For example, 2
                            ' days at 300 gives -600. Cap2 and Cap3 below are stored with whatever
                            ' sign they were entered with.
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' The DIASF count is copied into Cap1 so the captured-days field reflects
                        ' what was charged. Both branches of the test that follows compute the
                        ' negated product of those days and the daily wage.
                        .Cap1 = mCONCEPTOS.Item("DIASF").Total
                        If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                            .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                        Else
                            .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                        End If
                    End If

                    ' Gravado takes the same negative value as Total for this deduction.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
            End Try
        End Function


#End Region

#Region "INCAPACIDAD ENFERMEDAD ACCIDENTE"
        ''' <summary>
        ''' Sickness or accident incapacity for concept 02B, tracked by the DINCAP day counter. It
        ''' follows the same pattern as p_02A_FaltaInjust: captured Cap1 days are copied to DINCAP
        ''' and charged negatively at the daily wage, Cap2 or Cap3 are used as entered, and an
        ''' uncaptured concept reads its days from DINCAP.
        ''' </summary>
        Public Overloads Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02B_IncapEG
            Try
                With mCONCEPTOS.Item("02B")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DINCAP").Total = .Cap1
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                        ' For example, a DINCAP Total of 3 at a daily wage of 250 gives a Total of
                        ' -750 and sets Cap1 to 3.
                        .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02B_IncapEG : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Maternity incapacity for concept 02C, with the same negative days-times-wage pattern.
        ''' The day counter here is DIASM, which is written from a captured Cap1 and read when the
        ''' concept is not captured.
        ''' </summary>
        Public Overloads Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02C_IncapMaternidad
            Try
                With mCONCEPTOS.Item("02C")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DIASM").Total = .Cap1
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        .Cap1 = mCONCEPTOS.Item("DIASM").Total
                        ' The amount is negated like the other absence concepts, so Gravado ends
                        ' up negative as well.
                        .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Work-risk incapacity for concept 02D, with the same pattern using the DIAST day counter.
        ''' A captured Cap2 or Cap3 bypasses DIAST and the daily wage entirely.
        ''' </summary>
        Public Overloads Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02D_IncapRT
            Try
                With mCONCEPTOS.Item("02D")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DIAST").Total = .Cap1
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        .Cap1 = mCONCEPTOS.Item("DIAST").Total
                        .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02D_IncapRT : " & ex.Message)
            End Try
        End Function

#End Region

#Region "PERMISO SOLIDARIO CON SUELDO"
        ''' <summary>
        ''' Concept 02E with the DIASO day counter. As the code stands, its day-based amount is
        ''' negated like the absence concepts, so it reduces pay.
        ''' </summary>
        Public Overloads Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02E_PermisoSolidario
            Try
                With mCONCEPTOS.Item("02E")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DIASO").Total = .Cap1
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Without a capture, the DIASO count drives both Cap1 and the negative
                        ' Total.
                        .Cap1 = mCONCEPTOS.Item("DIASO").Total
                        .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
            End Try
        End Function
#End Region

#Region "PERMISO SIN GOCE DE SUELDO"
        ''' <summary>
        ''' Unpaid leave for concept 02F, using the DIASP day counter. Captured Cap1 days are stored
        ''' in DIASP and charged as a negative Total of days times the daily wage.
        ''' </summary>
        Public Overloads Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02F_PermisoSSueldo
            Try
                With mCONCEPTOS.Item("02F")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DIASP").Total = .Cap1
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        .Cap1 = mCONCEPTOS.Item("DIASP").Total
                        .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
            End Try
        End Function
#End Region

#Region "RETARDOS"
        ''' <summary>
        ''' Late arrivals for concept 02G, using the DIASR counter with the same days-times-wage
        ''' negative amount. A zero count in DIASR gives a Total of zero.
        ''' </summary>
        Public Overloads Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02G_Retardos
            Try
                With mCONCEPTOS.Item("02G")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DIASR").Total = .Cap1
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' The DIASR count is charged as whole days at the daily wage. For example,
                        ' a DIASR of 0.5 at 300 gives -150.
                        .Cap1 = mCONCEPTOS.Item("DIASR").Total
                        .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02G_Retardos : " & ex.Message)
            End Try
        End Function
#End Region

#Region "SUSPENDIDO POR MEDICA"
        ''' <summary>
        ''' Concept 02H with the DIASS day counter. It follows the same captured and uncaptured
        ''' rules and negative sign as the other absence concepts.
        ''' </summary>
        Public Overloads Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02H_Suspendido
            Try
                With mCONCEPTOS.Item("02H")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DIASS").Total = .Cap1
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        .Cap1 = mCONCEPTOS.Item("DIASS").Total
                        .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02H_Suspendido : " & ex.Message)
            End Try
        End Function
#End Region

#Region "PERMISO CON SUELDO"
        ''' <summary>
        ''' Concept 02I with day counter DIASC. Captured Cap1 days are paid and copied to DIASC;
        ''' Cap2 and Cap3 are used as entered.
        ''' </summary>
        Public Overloads Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02I_PermisoCSueldo
            ' Unlike the absence concepts above, the days-times-wage product is kept positive
            ' here.
            Try
                With mCONCEPTOS.Item("02I")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DIASC").Total = .Cap1
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Without a capture, DIASC supplies the day count. For example, 2 days at
                        ' 300 gives a Total of 600.
                        .Cap1 = mCONCEPTOS.Item("DIASC").Total
                        .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
            End Try
        End Function
#End Region

#Region "PERMISO POR PATERNIDAD"
        ''' <summary>
        ''' Paternity leave for concept 02P. When it is not captured, the days come from DPXP and
        ''' are paid at the daily wage. The result is not added to PGR1 here.
        ''' </summary>
        Public Overloads Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try

                With mCONCEPTOS.Item("02P")

                    If .Capturado Then
                        ' For a numeric Cap1, comparing with Nothing is the same as comparing with
                        ' zero. Cap1 is stored directly as the amount, so a captured Cap1 of 3
                        ' gives a Total of 3, not 3 days of wage.
                        If .Cap1 <> Nothing Then
                            .Total = .Cap1
                        Else
                            .Total = 0
                        End If

                    Else
                        ' The DPXP count is copied to Cap1 and multiplied by the daily wage. For
                        ' example, 5 days at 300 gives 1500.
                        .Cap1 = mCONCEPTOS.Item("DPXP").Total
                        .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            Catch ex As Exception
                MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
            End Try

        End Function
#End Region

#Region "DESCANSO POR VAC"
        ''' <summary>
        ''' Concept 02J with the DIASX day counter, negated like the absence concepts. A captured
        ''' Cap1 updates DIASX, and an uncaptured concept reads its days back from it.
        ''' </summary>
        Public Overloads Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02J_DescansoXVac
            Try
                With mCONCEPTOS.Item("02J")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DIASX").Total = .Cap1
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        .Cap1 = mCONCEPTOS.Item("DIASX").Total
                        .Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
            End Try
        End Function
#End Region

#Region "FUNCION PARA COMISIONES"

        ''' <summary>
        ''' Commissions for concept 03. Capturado is not checked: the first nonzero of Cap1, Cap2
        ''' and Cap3 becomes the Total, and the result is added to PGR1.
        ''' </summary>
        Public Overloads Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_03_Comisiones
            Try
                With mCONCEPTOS
                    ' When all three capture fields are zero, no branch runs, so the Total already
                    ' in the collection is kept and still summed into PGR1.
                    If .Item("03").Cap1 <> 0 Then
                        .Item("03").Total = .Item("03").Cap1
                    ElseIf .Item("03").Cap2 <> 0 Then
                        .Item("03").Total = .Item("03").Cap2
                    ElseIf .Item("03").Cap3 <> 0 Then
                        .Item("03").Total = .Item("03").Cap3
                    End If
                    'SE AGREGA A PERCEPCIONES GRAVADAS
                    .Item("PGR1").Total += .Item("03").Total

                    'SE OBTIENE EL GRAVADO Y EXENTO
                    .Item("03").Exento = 0
                    .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
            End Try
        End Function
#End Region

#Region "FUNCION PARA CUARTOS EXTRAS"

        ''' <summary>
        ''' Extra-room pay for concept 04. The amount comes either from captured quantities priced
        ''' with gPARAMS02.CuartosExtras or from a query over the period. It is then added to PGR1.
        ''' </summary>
        Public Overloads Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_04_CuartosExtras

            ' Declared before the Try. The table created here is replaced by the result of
            ' CalculoCuartosExtras when 04 is not captured.
            Dim DtCuartosExtra As New DataTable

            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim RowCuartosExtra As DataRow
                Dim totalCuartos As Double = 0
                Dim Cap1CuartosExtras As Integer = 0
                ' Total is reset first, so a stale value cannot survive when the query returns
                ' Nothing.
                CONCEPTOS.Item("04").Total = 0
                If CONCEPTOS.Item("04").Capturado = True Then
                    ' Cap1 is a room count priced at gPARAMS02.CuartosExtras, and Cap2 is an extra
                    ' amount added on top. For example, 4 rooms at 150 plus a Cap2 of 50 gives
                    ' 650.
                    CONCEPTOS.Item("04").Total = CONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                    CONCEPTOS.Item("04").Total += CONCEPTOS.Item("04").Cap2
                Else
                    ' The query is keyed by trimmed company and worker keys, the period's start
                    ' and end dates, the room price and the upper-cased form key. Only its first
                    ' row is read.
                    DtCuartosExtra = CLS_CALCULO.CalculoCuartosExtras(TRABAJADOR.ClaveCompania.Trim, TRABAJADOR.Clave.Trim, PERIODO.FechaInicial, PERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                    If DtCuartosExtra IsNot Nothing Then
                        If DtCuartosExtra.Rows.Count > 0 Then
                            RowCuartosExtra = DtCuartosExtra.Rows(0)
                            ' A DBNull COSTO_TOTAL or TOTAL_CUARTOS counts as zero. IIf evaluates
                            ' both arms, which is harmless here because both are plain reads of
                            ' the row.
                            totalCuartos = IIf(Not IsDBNull(RowCuartosExtra("COSTO_TOTAL")), RowCuartosExtra("COSTO_TOTAL"), 0)
                            ' The room count passes through an Integer, so a fractional
                            ' TOTAL_CUARTOS is rounded to a whole number before it reaches Cap1.
                            Cap1CuartosExtras = IIf(Not IsDBNull(RowCuartosExtra("TOTAL_CUARTOS")), RowCuartosExtra("TOTAL_CUARTOS"), 0)
                        End If
                        ' For an empty table, Cap1 and Total both become zero. If the query
                        ' returned Nothing, these assignments are skipped, so Cap1 keeps its
                        ' earlier value while Total stays at the zero set above.
                        CONCEPTOS.Item("04").Cap1 = Cap1CuartosExtras
                        CONCEPTOS.Item("04").Total = totalCuartos
                    End If

                End If

                ' This runs on both paths, so the extra-room amount always joins PGR1 once per
                ' call.
                CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("04").Total

                'SE OBTIENE EL GRAVADO Y EXENTO
                CONCEPTOS.Item("04").Exento = 0
                CONCEPTOS.Item("04").Gravado = CONCEPTOS.Item("04").Total - CONCEPTOS.Item("04").Exento

            Catch ex As Exception
                MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
            End Try
        End Function

#End Region
    End Class
End Namespace
