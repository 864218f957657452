' Computes the perception and leave concepts of one worker's payroll for a period, writing each
' result into the shared concept collection keyed by string codes. Each method either uses
' manually captured values (Cap1, Cap2, Cap3) or derives its amount from the worker's daily or
' monthly wage and a day-count concept, then sets Exento to zero and Gravado to the whole Total.
' Several methods both read and write day-count concepts such as DNOM, SEPD or DIASF, so the order
' in which callers run them changes the results. Sueldo, honorarios, comisiones and cuartos extras
' also add their Total into the PGR1 accumulator. Any exception is shown in a message box and
' swallowed, leaving the values written before the failure.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.OleDb
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports DALSOFT.PROCNOM

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_CRYSTAL_SFO : Implements I_FORMULARIO

        Dim OPERACION As String


#Region " PERCEPCIONES "

        ''---------------------------------------------------------------------------------------
        '' Calculos Percepciones p_01_ 
        ''---------------------------------------------------------------------------------------

        ' Calcula el Sueldo
        Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mTRABAJADOR
                    Dim CONCEPTOS = mCONCEPTOS
                    Dim PERIODO = mPERIODO
                    ' A captured concept treats Cap1 as a number of days and Cap2 as a fixed
                    ' amount, and Cap1 wins when both are set. For example, Cap1 = 15 and
                    ' SueldoDiario = 300 give Total 4500 and DNOM 15. With both zero the Total is
                    ' 0.
                    If CONCEPTOS("01").Capturado Then
                        If CONCEPTOS("01").Cap1 <> 0 Then
                            ' DNOM is overwritten here, while p_02_SeptimoDia adds its days to
                            ' DNOM. The combined count only holds if this method runs before that
                            ' one.
                            CONCEPTOS("DNOM").Total = CONCEPTOS("01").Cap1
                            CONCEPTOS("01").Total = .SueldoDiario * CONCEPTOS("01").Cap1
                        ElseIf CONCEPTOS("01").Cap2 <> 0 Then
                            CONCEPTOS("01").Total = CONCEPTOS("01").Cap2
                        Else
                            CONCEPTOS("01").Total = 0
                        End If
                    Else
                        ' Either setting of PagoVigencia copies the DVIG total into Cap1. That day
                        ' count is used below when there is no movement, and it stays visible as
                        ' the captured-days value.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            CONCEPTOS("01").Cap1 = CONCEPTOS("DVIG").Total
                        Else
                            CONCEPTOS("01").Cap1 = CONCEPTOS("DVIG").Total
                        End If
                        ' When the worker has a movement inside the period dates, the days are
                        ' split. DiasMovimiento days are paid at the current SueldoDiario and the
                        ' rest of the DVIG days at SalarioAnterior. For example, DVIG 15,
                        ' DiasMovimiento 5, SueldoDiario 400, SalarioAnterior 300 and Pago30 0
                        ' give 5*400 + 10*300 = 5000.
                        If .MovimientoEnPeriodoActual(mTRABAJADOR, PERIODO.FechaInicial, PERIODO.FechaFinal) Then
                            Dim Pago30 As Integer = 0
                            ' Pago30 moves one day from the current wage to the previous wage.
                            ' This happens only when all of these hold: the category starts with
                            ' Q, the period has 16 days, CategoriaFactor is "C", PagoConfianza is
                            ' on and the period closes a month. With Pago30 = 1, the example above
                            ' becomes 4 current days and 11 previous days. The And operator
                            ' evaluates every operand, with no short-circuit.
                            If Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.Dias = 16 And .CategoriaFactor = "C" And gPARAMS02.PagoConfianza And PERIODO.IsMesFin Then Pago30 = 1
                            Dim SueldoActual = .SueldoDiario * (.DiasMovimiento - Pago30)
                            Dim SueldoAnterior = .SalarioAnterior * (CONCEPTOS("DVIG").Total - (.DiasMovimiento - Pago30))
                            CONCEPTOS("01").Total = SueldoActual + SueldoAnterior
                        Else
                            CONCEPTOS("01").Total = .SueldoDiario * CONCEPTOS("01").Cap1
                        End If
                    End If
                    ' The exempt part is fixed at zero, so the whole salary is taxable.
                    CONCEPTOS("01").Exento = 0
                    CONCEPTOS("01").Gravado = CONCEPTOS("01").Total - CONCEPTOS("01").Exento
                    ' PGR1 is added to, not assigned, so its final value depends on what earlier
                    ' calls in the run already put into it.
                    CONCEPTOS("PGR1").Total += CONCEPTOS("01").Total
                End With
            Catch ex As Exception
                ' The error is only shown. Execution continues, and any Cap1 or Total already
                ' written above is kept.
                MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            End Try
        End Function

        Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim CONCEPTOS = mCONCEPTOS
                With mTRABAJADOR
                    ' A captured Cap1 is a full amount here, not a day count. Without capture the
                    ' whole monthly salary is paid, whatever the number of days in the period.
                    If CONCEPTOS("01A").Capturado Then
                        CONCEPTOS("01A").Total = CONCEPTOS("01A").Cap1
                    Else
                        CONCEPTOS("01A").Total = .SueldoMensual
                    End If
                    ' The addition to PGR1 comes before the exempt split, but Total is already
                    ' final at this point, so the order does not matter.
                    CONCEPTOS("PGR1").Total += CONCEPTOS("01A").Total
                    CONCEPTOS("01A").Exento = 0
                    CONCEPTOS("01A").Gravado = CONCEPTOS("01A").Total - CONCEPTOS("01A").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_01A_Honorarios : " & ex.Message)
            End Try
        End Function

        Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim CONCEPTOS = mCONCEPTOS
                ' There is no fallback calculation. When the concept is not captured, Total keeps
                ' whatever value it already had, and that value is still added to PGR1.
                If CONCEPTOS("01B").Capturado Then CONCEPTOS("01B").Total = CONCEPTOS("01B").Cap1
                CONCEPTOS("PGR1").Total += CONCEPTOS("01B").Total
                CONCEPTOS("01B").Exento = 0
                CONCEPTOS("01B").Gravado = CONCEPTOS("01B").Total - CONCEPTOS("01B").Exento
            Catch ex As Exception
                MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
            End Try
        End Function

        '' Calculos Descansos
        ''---------------------------------------------------------------------------------------

        'Calcula el DESCANSO 
        Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                ' The With block works on concept "02". The exempt and taxable lines below reach
                ' the same item through the collection again.
                With mCONCEPTOS("02")
                    If .Capturado Then
                        ' When captured, Cap1 is a number of rest days paid at the daily wage. The
                        ' days are added to DNOM and replace the SEPD total, so later readers of
                        ' SEPD see the captured count. Cap2 and Cap3 are plain amounts, and the
                        ' first non-zero one is used.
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
                        ' With PagoVigencia "NO", the days come from the captured value of SEPD.
                        ' Otherwise they come from its computed total. For example, SEPD 2 with
                        ' SueldoDiario 300 gives 600. This concept is not added to PGR1 here.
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
                MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
            End Try
        End Function

        'Calcula DESCANSOS POR FALTA INJUSTIFICADA 
        Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02A")
                    ' Unjustified absences are a deduction, so a captured Cap1 day count becomes a
                    ' negative Total. It is also stored as the DIASF total. Cap2 and Cap3 are
                    ' copied without a sign change.
                    If .Capturado Then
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
                        ' The uncaptured day count comes from DIASF and is echoed into Cap1 so the
                        ' days used remain visible.
                        .Cap1 = mCONCEPTOS("DIASF").Total
                        ' Both branches apply the same formula, so 15 or more days deduct at the
                        ' same daily rate as fewer. For example, DIASF 2 and SueldoDiario 300 give
                        ' -600.
                        If mCONCEPTOS("DIASF").Total >= 15 Then
                            .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                        Else
                            .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                        End If
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
            End Try
        End Function

        Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02B")
                    If .Capturado Then
                        ' Same pattern for sickness incapacity, using DINCAP as the day count.
                        ' Captured days overwrite DINCAP and are deducted at the daily wage. Cap2
                        ' and Cap3 are taken as signed amounts.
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
                        ' Without capture, the DINCAP days are deducted. For example, 3 days at
                        ' 250 give -750.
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

        Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02C")
                    If .Capturado Then
                        ' Maternity incapacity keeps its day count in DIASM. A captured Cap1
                        ' replaces it, and the deduction is days times SueldoDiario, negated.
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
                        ' When there is no DIASM total, the count is 0 and so is the deduction.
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

        Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02D")
                    If .Capturado Then
                        ' Work-risk incapacity uses DIAST for its days. Cap1 is negated, but Cap2
                        ' and Cap3 pass through with whatever sign was captured.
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
                        ' For example, DIAST 4 and SueldoDiario 200 give Cap1 4 and Total -800.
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

        Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02E")
                    If .Capturado Then
                        ' This permission is deducted like the incapacities, with its days stored
                        ' in DIASO.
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
                        ' The uncaptured result comes only from the DIASO total. The worker's
                        ' other leave concepts are not consulted.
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

        Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02F")
                    If .Capturado Then
                        ' Unpaid permission days go to DIASP and are deducted at the daily wage.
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
                        ' For example, DIASP 1 and SueldoDiario 350 give -350.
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

        Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02G")
                    If .Capturado Then
                        ' Late arrivals are counted in DIASR units and deducted at the full daily
                        ' wage per unit.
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
                        ' The DIASR total is copied into Cap1 before the deduction is computed
                        ' from the same value.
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

        Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02H")
                    If .Capturado Then
                        ' Suspension days are kept in DIASS and deducted. The first non-zero value
                        ' among Cap1, Cap2 and Cap3 decides which branch applies.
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
                        ' For example, DIASS 3 and SueldoDiario 300 give -900.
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

        Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02I")
                    If .Capturado Then
                        ' Unlike the other leave concepts, paid permission keeps a positive sign.
                        ' Captured days go to DIASC and are paid at the daily wage.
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
                        ' For example, DIASC 2 and SueldoDiario 300 give +600. It is not added to
                        ' PGR1 here.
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

        Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02P")
                    ' Here a captured Cap1 is an amount, not days, and Cap2 and Cap3 are ignored.
                    ' The DPXP day count is not updated from the capture.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Without capture, the DPXP days are paid at the positive daily wage. For
                        ' example, 5 days at 300 give 1500.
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

        Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02J")
                    If .Capturado Then
                        ' Rest days replaced by vacation are stored in DIASX and deducted at the
                        ' daily wage.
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
                        ' For example, DIASX 2 and SueldoDiario 400 give -800.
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

        ' Calcula las comisiones
        Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    ' Commissions ignore the Capturado flag. The first non-zero Cap among Cap1,
                    ' Cap2 and Cap3 becomes the Total. For example, Cap1 0 and Cap2 1200 give
                    ' 1200. If all three are zero, Total is left as it was and is still added to
                    ' PGR1.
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
            Catch ex As Exception
                MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
            End Try ' CARGADO
        End Function


        ' Calcula las Cuartos Extras
        Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Both accumulators start at zero, so a missing result row or a null column
            ' contributes nothing.
            Dim COSTO_TOTAL As Double = 0 : Dim TOTAL_CUARTOS As Integer = 0
            Dim TbCuartos As New DataTable : Try
                With mCONCEPTOS
                    ' Total is cleared first, so a null result from the lookup leaves 0 rather
                    ' than an earlier value.
                    .Item("04").Total = 0
                    If .Item("04").Capturado Then
                        ' Captured rooms are priced at the gPARAMS02.CuartosExtras rate, and Cap2
                        ' is added as a fixed amount. For example, Cap1 3, rate 250 and Cap2 100
                        ' give 850.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                        .Item("04").Total += .Item("04").Cap2
                    Else
                        ' Obtengo Total de Cuartos
                        TbCuartos = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, _
                             mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                        ' The lookup gets trimmed company and worker keys, the period dates, the
                        ' room rate and the upper-cased form key, and only its first row is read.
                        If Not TbCuartos Is Nothing Then
                            If TbCuartos.Rows.Count > 0 Then
                                Dim Row As DataRow = TbCuartos.Rows(0)
                                ' IIf evaluates both arguments, but each argument only reads the
                                ' column, so a DBNull value simply falls back to 0.
                                COSTO_TOTAL = IIf(Not IsDBNull(Row("COSTO_TOTAL")), Row("COSTO_TOTAL"), 0)
                                TOTAL_CUARTOS = IIf(Not IsDBNull(Row("TOTAL_CUARTOS")), Row("TOTAL_CUARTOS"), 0)
                            End If
                            ' When the table exists but has no rows, Cap1 and Total become 0. When
                            ' the table is Nothing, Cap1 is left as it was and Total stays at the
                            ' cleared 0.
                            .Item("04").Cap1 = TOTAL_CUARTOS
                            .Item("04").Total = COSTO_TOTAL
                        End If
                    End If
                    ' The room amount joins the PGR1 accumulator in both the captured and the
                    ' looked-up case.
                    .Item("PGR1").Total += .Item("04").Total
                    .Item("04").Exento = 0
                    .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                End With
            Catch ex As Exception : MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message) ' CARGADO
            End Try
        End Function

#End Region


    End Class

End Namespace
