' Runs the special payroll calculations for one worker: a savings-fund refund, a profit-sharing
' (PTU) payment and a special-period bonus, each through the I_FORMULARIO entry points. Every
' entry point first checks mTRABAJADOR.CalcularNomina and then calls a fixed sequence of concept
' routines, all sharing the same worker, period and mCONCEPTOS collection. The order of the calls
' is the order in which those routines run against that shared collection. Each entry point
' catches any exception and shows it in a message box without rethrowing it, so a failure skips
' the remaining steps of that call.
Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

    ''' <summary>
    ''' Both refund routines, the worker's and the company's, run before the summary steps. They are
    ''' the only calls here that receive mANUALES, mSALDOS and mHORAsEXTRAS; the later steps get
    ''' only the worker, the period and mCONCEPTOS.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try


            ' When CalcularNomina is false, nothing runs at all, and no not-calculated routine is
            ' called as ProcesarCalculoPTU does.
            If mTRABAJADOR.CalcularNomina Then

                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, _
                                                  mPERIODO, _
                                                  mCONCEPTOS, _
                                                  mANUALES, _
                                                  mSALDOS, _
                                                  mHORAsEXTRAS)

                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, _
                                                  mPERIODO, _
                                                  mCONCEPTOS, _
                                                  mANUALES, _
                                                  mSALDOS, _
                                                  mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' c_PERC_PERCEPCIONES_ runs a second time after c_PGR1_PERCEPCION_GRAVADA_, so
                ' c_DEDU_DEDUCCIONES_ and c_CHEQ_NOMINA_ELECTRONICA_ follow this second pass
                ' rather than the first.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            End If

        Catch ex As Exception
            ' The message box waits until it is closed, and the caller gets no exception.
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Computes the PTU days first, then the PTU payment, so that both come before the earnings,
    ''' exempt and deduction steps.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try

            If mTRABAJADOR.CalcularNomina Then
                ''>> DIAS
                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ''>> PAGO PTU 
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Here the tax step is d_51x_REGLAMENTO_86_PTU_, and there is no table-based ISPT
                ' choice as in ProcesarCalculoPeriodoEspecial. It runs after the exempt step and
                ' before pension and deductions.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                ' Only this entry point handles a worker who is not to be calculated, by calling
                ' c_NO_CALCULADO_INCAPACITADO.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CIS.ProcesarCalculoPTU : " & ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial     '1x no puedo poner sobre carga por que desde la invocacion de la funcion no hay distincion
        Try

            'PERIODO ESPECIAL

            If mTRABAJADOR.CalcularNomina Then

                ' The special period pays concept 29. Its Reglamento value later picks the
                ' withholding route.
                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' A Reglamento of 80 takes the ISPT route and 86 takes the rule-86 route. Any
                ' other value runs no tax step and goes straight to pension. If mCONCEPTOS has no
                ' "29" entry, the exception lands in the Catch below.
                If mCONCEPTOS("29").Reglamento = 80 Then
                    ' The table code is trimmed before the comparison, so " 99 " still selects the
                    ' projection branch. ISPTProyectaPeriodo 1, 2 or 3 picks the routine, and any
                    ' other value runs no tax routine.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                ' This is the only variant that takes an extra argument, and it
                                ' receives the literal "N".
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        ' Any table code other than "99" uses the period's own ISPT table.
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Pension and deductions follow whichever tax route ran, or none.
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try

            ' This entry point and ProcesarCalculoEspecial2 check the flag but call no concept
            ' routines. Their Implements clauses are commented out, so they are reachable only
            ' through the class itself.
            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
 
End Class
