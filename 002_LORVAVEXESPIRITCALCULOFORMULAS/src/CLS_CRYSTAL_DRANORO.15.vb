' Payroll entry points for special runs: a savings-fund refund, profit sharing (PTU) and a special
' period, plus two further routines with the same signature. Each entry point first checks the
' worker's CalcularNomina flag. It then passes the same mCONCEPTOS collection, in a fixed order,
' through routines that produce amounts (p_, d_) and routines that total them (c_). Any exception
' ends that worker's run at the failing step and is reported in a message box instead of being
' raised to the caller.
Option Strict Off
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.clsCONCEPTO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraLogic
Imports MinetraLogic.MdlStrings

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

#Region "     PROCESAR CALCULOS            *** XIII APARTADO ***                                           "


    ''' <summary>
    ''' Runs the employee refund and then the company refund, followed by the totals chain. mSALDOS
    ''' and mHORAsEXTRAS reach only the two refund routines. c_PERC_PERCEPCIONES_ runs twice, and
    ''' the second call comes after the exempt and taxable steps.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        ' Because the Catch only shows the message, the method returns normally. The caller
        ' carries on, and any steps after the failing one are skipped for this worker.
        Try

            ' When CalcularNomina is False nothing is calculated here, and, unlike the PTU
            ' routine, no not-calculated routine is called.
            If mTRABAJADOR.CalcularNomina Then

                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ''(SWITCH 40)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SELMERO.ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try

    End Sub


#End Region


#Region "     PROCESAR CALCULOS            *** XVII APARTADO ***                                           "

    ''' <summary>
    ''' PTU chain: days, payment, then perception and exempt totals. Tax uses the reglamento 86 PTU
    ''' routine, followed by alimony, deductions, the electronic-payroll net and the two-percent
    ''' step. Unlike the other two chains, it makes no c_PGR1_PERCEPCION_GRAVADA_ call.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

        Try

            If mTRABAJADOR.CalcularNomina Then

                c_DPTU_DIAS_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Tax and alimony are computed before c_DEDU_DEDUCCIONES_ in this sequence, so the
                ' deduction total runs after both.
                d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ''(SWITCH 40)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else
                ' Workers not flagged for calculation are still passed to
                ' c_NO_CALCULADO_INCAPACITADO, so this run handles them instead of skipping them
                ' silently.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SELMERO.ProcesarCalculoPTU : " & ex.Message)
        End Try


    End Sub


#End Region

#Region "   APARTADO 40 periodo especial "
    ''' <summary>
    ''' Special-period chain: concept 29 bonus, then totals, then a tax routine chosen from concept
    ''' 29's Reglamento value, then alimony, deductions, net and the two-percent step.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            If mTRABAJADOR.CalcularNomina Then

                p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Reglamento 80 takes the table-driven tax path and 86 the alternative routine.
                ' Any other value calls no tax routine, and the flow continues at the alimony
                ' step.
                If mCONCEPTOS.Item("29").Reglamento = 80 Then 'DEFINIR SI SE CALCULA POR REGLAMENTO  
                    ' The table code is trimmed before comparing. For example, " 99 " becomes
                    ' "99", and with ISPTProyectaPeriodo = 2 d_51_ISPT_Proyecta runs. Any code
                    ' other than "99" uses d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        ' Only the values 1, 2 and 3 select a tax routine. Any other parameter
                        ' value leaves the worker with no tax call on this path.
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                        End Select
                    Else
                        d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If
                ElseIf mCONCEPTOS.Item("29").Reglamento = 86 Then
                    d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS) ''(SWITCH 40)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try

    End Sub
#End Region

#Region "       NO TIENE APARTADOS PROTEGIDOS "
    ''' <summary>
    ''' The Implements clause is commented out, so this routine is not bound to an I_FORMULARIO
    ''' member and runs only when called by name. Inside the Try, the CalcularNomina check has no
    ''' statements.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoContingencia

        Try

            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same shape as ProcesarCalculoContingencia: it is not bound to the interface, and the flag
    ''' check contains no statements, so a call only evaluates CalcularNomina.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.ProcesarCalculoEspecial2

        Try

            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try

    End Sub


#End Region


End Class
